' Builds the election list and the voter number fields on an acceptance screen. showDataElection
' makes one table row per entry in staElections. Each row gets code master texts and, when one
' exists, the first non-cancelled record in datVoteInfo for that election. The table is bound to
' grdElectionList, and then the row checkboxes are enabled, selected or locked. showDataNumbers
' copies fields of one voter record into text boxes, formatted by the barcode item masters and
' system settings. Both functions show an error box and return False when an exception is caught.
Imports System.Web.UI.WebControls

Partial Public Class Accept

#Region "データ表示"

    ''' <summary>
    ''' 検索結果一覧を表示します。
    ''' </summary>
    ''' <param name="staVoter">選挙人情報です。</param>
    ''' <param name="staElections">選挙情報です。</param>
    ''' <param name="datVoteInfo">投票情報です。</param>
    ''' <returns>処理結果</returns>
    ''' <remarks></remarks>
    Private Function showDataElection(ByRef staVoter As InfoVoterState, _
        ByRef staElections() As InfoElectionState, _
        ByRef datVoteInfo As DataTable, ByRef intDefaultID As Integer) As Boolean

        ' The result stays True unless the Try block fails or SetElectionEnabled returns False;
        ' every later step checks this value.
        showDataElection = True

        ' The grid source is reset before the table is rebuilt. The vote counts read further down
        ' come from mVoteCountM and mVoteCountF after GetVoteData has run on the same elections.
        Me.grdElectionList.DataSource = Nothing

        '選挙人充当処理
        GetVoteData(staElections)

        ' Only building and binding the table is guarded here. The selection and restriction steps
        ' after End Try run even after a failure, guarded only by the result flag.
        Try

            Dim dat受付一覧 As DataTable = New DataTable

            ' Rows are added from an object array by position, so the column order here must match
            ' the ElectionCol indexes used below.
            dat受付一覧.Columns.Add("選択")
            dat受付一覧.Columns.Add("受付可否")
            dat受付一覧.Columns.Add("選挙名")
            dat受付一覧.Columns.Add("受理日時")
            dat受付一覧.Columns.Add("受付場所")
            dat受付一覧.Columns.Add("男")
            dat受付一覧.Columns.Add("女")
            dat受付一覧.Columns.Add("計")
            dat受付一覧.Columns.Add("交付日")
            dat受付一覧.Columns.Add("受付区分")
            dat受付一覧.Columns.Add("投票事由")
            dat受付一覧.Columns.Add("投票方法")
            dat受付一覧.Columns.Add("投票立会人1")
            dat受付一覧.Columns.Add("投票立会人2")
            dat受付一覧.Columns.Add("代理事由")
            dat受付一覧.Columns.Add("代理補助者氏名1")
            dat受付一覧.Columns.Add("代理補助者氏名2")

            Dim intRowIndex As Integer
            Dim intColumnIndex As Integer
            Dim strCode As String
            Dim aryData() As Object
            Dim datDate As Date
            Dim intIndexR As Integer
            Dim aryVoteInfo() As DataRow

            For intRowIndex = 0 To staElections.Length - 1

                ' The array is sized from the grid's column count. DataRowCollection.Add throws
                ' when the array is longer than the table's columns, so the grid must not have
                ' more than these columns. Slots that are never assigned stay empty in the row.
                ReDim aryData(Me.grdElectionList.Columns.Count - 1)

                For intColumnIndex = 0 To aryData.Length - 1
                Next

                ' Only the table value is False here; the visible checkbox state is set on the
                ' grid controls after DataBind.
                aryData(ElectionCol.選択) = False
                aryData(ElectionCol.選挙名) = staElections(intRowIndex).Election.Name

                ' Code-to-text lookups scan the master array linearly and stop at the first
                ' matching code. A code with no match leaves the cell empty.
                If String.IsNullOrEmpty(staElections(intRowIndex).AcceptKind) = False Then
                    For intIndexR = 0 To Me.Mst受付区分コード.Length - 1
                        If staElections(intRowIndex).AcceptKind.Equals(Me.Mst受付区分コード(intIndexR).Code) Then
                            ''受付区分コード
                            aryData(ElectionCol.受付区分) = Me.Mst受付区分コード(intIndexR).Text
                            Exit For
                        End If
                    Next
                End If

                If String.IsNullOrEmpty(staElections(intRowIndex).AcceptWay) = False Then
                    For intIndexR = 0 To Me.Mst投票方法コード.Length - 1
                        If staElections(intRowIndex).AcceptWay.Equals(Me.Mst投票方法コード(intIndexR).Code) Then
                            '投票方法
                            aryData(ElectionCol.投票方法) = Me.Mst投票方法コード(intIndexR).Text
                            Exit For
                        End If
                    Next
                End If

                ' The filter uses the numeric election ID and skips cancelled records. Only the
                ' first matching row is used; with no match, all vote-related columns stay empty.
                aryVoteInfo = datVoteInfo.Select("[選挙ID]=" & staElections(intRowIndex).Election.ID.ToString() & " AND [取消日時] IS NULL")

                If aryVoteInfo.Length > 0 Then

                    strCode = Me.GetString(aryVoteInfo(0)("投票事由"))
                    If String.IsNullOrEmpty(strCode) = False Then
                        For intIndexR = 0 To Me.Mst投票事由コード.Length - 1
                            If strCode.Equals(Me.Mst投票事由コード(intIndexR).Code) Then
                                '投票事由
                                aryData(ElectionCol.投票事由) = Me.Mst投票事由コード(intIndexR).Text
                                Exit For
                            End If
                        Next
                    End If

                    '追加
                    ''投票立会人1
                    aryData(ElectionCol.投票立会人1) = Me.GetString(aryVoteInfo(0)("投票立会人１"))
                    ''投票立会人2
                    aryData(ElectionCol.投票立会人2) = Me.GetString(aryVoteInfo(0)("投票立会人２"))

                    ''代理事由
                    strCode = Me.GetString(aryVoteInfo(0)("代理事由"))
                    If String.IsNullOrEmpty(strCode) = False Then
                        For intIndexR = 0 To Me.Mst代理事由コード.Length - 1
                            If strCode.Equals(Me.Mst代理事由コード(intIndexR).Code) Then
                                '代理事由
                                aryData(ElectionCol.代理事由) = Me.Mst代理事由コード(intIndexR).Text
                                Exit For
                            End If
                        Next
                    End If
                    ''代理補助者1
                    aryData(ElectionCol.代理補助者1) = Me.GetString(aryVoteInfo(0)("代理補助者氏名１"))
                    ''代理補助者2
                    aryData(ElectionCol.代理補助者2) = Me.GetString(aryVoteInfo(0)("代理補助者氏名２"))

                    ' Date.MinValue marks "no date". Only dates later than it are written, so a
                    ' state not listed in the Select leaves the issue date cell blank.
                    datDate = Date.MinValue

                    ' The issue date depends on the vote state. For a returned ballot it is shown
                    ' only when the acceptance kind does not start with "0": "12" shows the absent
                    ' issue date, "02" shows nothing. An empty or missing AcceptKind makes
                    ' Substring throw, which the Catch handles.
                    Select Case staElections(intRowIndex).VoteState
                        Case VoteStateKind.交付無効 _
                            , VoteStateKind.受理 _
                            , VoteStateKind.交付 _
                            , VoteStateKind.受理無効

                            datDate = Me.GetDate(aryVoteInfo(0)("不在交付日"))

                        Case VoteStateKind.返票

                            If Not staElections(intRowIndex).AcceptKind.Substring(0, 1).Equals("0") Then

                                datDate = Me.GetDate(aryVoteInfo(0)("不在交付日"))

                            End If

                    End Select

                    ' The date is shown in Japanese era form with date only.
                    If Date.Compare(datDate, Date.MinValue) > 0 Then

                        ''交付日
                        aryData(ElectionCol.交付日) = AppGlobal.Format.ToJP(datDate, "gyy/MM/dd", EraNameTextKind.NORMAL)

                    End If

                    datDate = Date.MinValue

                    ' The acceptance date source follows the state: absentee acceptance date,
                    ' early vote date, processing time on the day, or for refused or returned
                    ' ballots a choice by the acceptance kind.
                    Select Case staElections(intRowIndex).VoteState
                        Case VoteStateKind.受理 _
                            , VoteStateKind.受理無効
                            '不在受理日
                            datDate = Me.GetDate(aryVoteInfo(0)("不在受理日"))

                        Case VoteStateKind.期日前
                            '投票日
                            datDate = Me.GetDate(aryVoteInfo(0)("投票日"))

                        Case VoteStateKind.当日
                            '投票処理日時
                            datDate = Me.GetDate(aryVoteInfo(0)("投票処理日時"))

                        Case VoteStateKind.拒否 _
                        , VoteStateKind.返票


                            ' Acceptance kinds starting with "0" take the vote date; any other
                            ' kind takes the absentee acceptance date.
                            If staElections(intRowIndex).AcceptKind.Substring(0, 1).Equals("0") Then

                                datDate = Me.GetDate(aryVoteInfo(0)("投票日"))

                            Else

                                datDate = Me.GetDate(aryVoteInfo(0)("不在受理日"))

                            End If

                    End Select

                    ' Only same-day votes add hours and minutes, because their source is a
                    ' processing date-time; every other state shows the date alone.
                    If Date.Compare(datDate, Date.MinValue) > 0 Then

                        ''受理日時
                        If staElections(intRowIndex).VoteState = VoteStateKind.当日 Then
                            aryData(ElectionCol.受理日時) = AppGlobal.Format.ToJP(datDate, "gyy/MM/dd HH:mm", EraNameTextKind.NORMAL)
                        Else
                            aryData(ElectionCol.受理日時) = AppGlobal.Format.ToJP(datDate, "gyy/MM/dd", EraNameTextKind.NORMAL)
                        End If

                    End If

                    ' The variable still holds the proxy reason code, so it is cleared here so
                    ' that value cannot end up as the place name.
                    strCode = Nothing

                    Select Case staElections(intRowIndex).VoteState
                        Case VoteStateKind.交付無効 _
                            , VoteStateKind.交付

                            '不在交付場所
                            strCode = Me.GetString(aryVoteInfo(0)("不在交付場所T"))

                        Case VoteStateKind.受理 _
                            , VoteStateKind.受理無効

                            '不在受理場所
                            strCode = Me.GetString(aryVoteInfo(0)("不在受理場所T"))

                        Case VoteStateKind.期日前
                            '投票受付場所
                            strCode = Me.GetString(aryVoteInfo(0)("投票受付場所T"))

                        Case VoteStateKind.当日
                            '投票投票所
                            strCode = Me.GetString(aryVoteInfo(0)("投票投票所T"))

                        ' A returned ballot with acceptance kind exactly "02" shows the polling
                        ' station where it was returned. Every other kind shows the return
                        ' reception place.
                        Case VoteStateKind.返票

                            '返票投票所
                            If staElections(intRowIndex).AcceptKind.Equals("02") Then

                                strCode = Me.GetString(aryVoteInfo(0)("返票投票所T"))

                            Else

                                '交付日 返票受付場所
                                strCode = Me.GetString(aryVoteInfo(0)("返票受付場所T"))

                            End If

                        ' Refused ballots write the place straight into the cell. strCode stays
                        ' Nothing, so the check below does not overwrite it.
                        Case VoteStateKind.拒否

                            '投票投票所
                            If staElections(intRowIndex).AcceptKind.Equals("02") Then

                                aryData(ElectionCol.受付場所) = Me.GetString(aryVoteInfo(0)("投票投票所T"))

                            Else

                                aryData(ElectionCol.受付場所) = Me.GetString(aryVoteInfo(0)("投票受付場所T"))

                            End If

                    End Select

                    ' An empty place name leaves the cell unset rather than blank-filled.
                    If String.IsNullOrEmpty(strCode) = False Then

                        aryData(ElectionCol.受付場所) = strCode

                    End If


                    ''場所名設定終了

                End If

                ' Per-election counts are used only when both count arrays line up with the
                ' elections. For example, with 3 elections and 2 male counts, every row shows 0.
                ' Otherwise the total is male plus female, so 4 and 5 give 9.
                If Me.mVoteCountM.Length = staElections.Length AndAlso Me.mVoteCountF.Length = staElections.Length Then
                    aryData(ElectionCol.男) = Me.mVoteCountM(intRowIndex)
                    aryData(ElectionCol.女) = Me.mVoteCountF(intRowIndex)
                    aryData(ElectionCol.計) = Me.mVoteCountM(intRowIndex) + Me.mVoteCountF(intRowIndex)
                Else
                    aryData(ElectionCol.男) = 0
                    aryData(ElectionCol.女) = 0
                    aryData(ElectionCol.計) = 0
                End If

                ' Array positions map to the table columns in the order they were added.
                dat受付一覧.Rows.Add(aryData)

            Next

            ' DataBind creates one grid row per election in order. The loops below rely on grid
            ' row i matching staElections(i).
            Me.grdElectionList.DataSource = dat受付一覧
            Me.grdElectionList.DataBind()

        Catch exp As Exception

            Me.ShowErrorBox(AppGlobal.User, "検索結果の表示中にエラーが発生しました。", exp)

            showDataElection = False

        End Try

        ' The accept day control is copied before SetElectionEnabled reads it.
        Me.TxtAcceptCheckDay = Me.txtAcceptDay

        ' Row enabling runs only after a successful bind, and its result becomes the function
        ' result.
        If showDataElection = True Then

            'cmd受付日訂正呼出　条件　交付済はクリック不可
            showDataElection = Me.SetElectionEnabled(Me.TxtAcceptCheckDay, True, staVoter, staElections)

        End If

        ' And, unlike AndAlso, evaluates acceptNeedSelectElection even when the result is already
        ' False.
        If showDataElection = True And Me.acceptNeedSelectElection() Then

            ' The default selection setting is applied to every row first.
            changeElectionListSelect(SEARCH_DEFAULT_SELECT, staElections)

            '交付でも初期選択がTrueの場合選択状態にする
            If Me.SEARCH_DEFAULT_SELECT = False And intDefaultID <> Integer.MinValue Then

                ' With default selection off and a default ID given (Integer.MinValue means none),
                ' only the row whose election ID matches is checked, and only if it is enabled for
                ' display. The search stops at the first match. Controls(1) expects the checkbox
                ' to be the second control in the cell.
                For intRowIndex As Integer = 0 To staElections.Length - 1

                    If staElections(intRowIndex).Election.ID = intDefaultID Then

                        If staElections(intRowIndex).ShowEnabledState = True Then

                            CType(Me.grdElectionList.Rows(intRowIndex).Cells(ElectionCol.選択).Controls(1), System.Web.UI.WebControls.CheckBox).Checked = True

                        End If

                        Exit For

                    End If

                Next

            End If

        End If

        ' This runs whether or not the bind succeeded. When the voter's acceptance is restricted
        ' by user ID, every row checkbox is disabled.
        For intRowIndex As Integer = 0 To Me.grdElectionList.Rows.Count - 1

            ''選択状態------------------------------

            If staVoter.UserIDRestrictAccept = True Then

                ''ログインID　≠　選挙..存在する場合

                CType(Me.grdElectionList.Rows(intRowIndex).Cells(ElectionCol.選択).Controls(1), Global.System.Web.UI.WebControls.CheckBox).Enabled = False

            End If


        Next intRowIndex

        ' On failure the source is cleared without calling DataBind again.
        If showDataElection = False Then

            Me.grdElectionList.DataSource = Nothing

        End If

    End Function

    ''' <summary>
    ''' 選挙人情報を表示します。
    ''' </summary>
    ''' <param name="datVoter">選挙人情報です。</param>
    ''' <returns>処理結果です。</returns>
    ''' <remarks></remarks>
    Private Function showDataNumbers(ByRef datVoter As DataRow) As Boolean

        ' The result stays True unless an exception is caught.
        showDataNumbers = True

        Dim intData As Integer
        Dim intIndex As Integer
        Dim datDate As Date
        Dim intCodeLength As Integer
        Dim strData As String

        Try

            ' The polls code is left-padded with zeros to the configured digit count: "5" with 3
            ' digits becomes "005". A longer code is left unchanged.
            Me.txtPollsCode.Text = Me.GetString(datVoter("投票区コード")).PadLeft(MstConstituency.DigitCodePolls, "0"c)

            ' The barcode item and format masters are parallel arrays, so each item is formatted
            ' with the format at the same index. Only items listed in the master are shown. A
            ' negative value leaves its text box unchanged.
            For intIndex = 0 To Me.Mstバーコード項目.Length - 1

                Select Case Me.Mstバーコード項目(intIndex)

                    Case BarcodeItemKind.簿冊番号
                        ''簿冊番号
                        intData = Me.GetInteger(datVoter("簿冊番号"))

                        If intData >= 0 Then

                            Me.txtBookNum.Text = AppGlobal.Format.ToStringNumber((intData), Me.Mstバーコード書式(intIndex))

                        End If

                    Case BarcodeItemKind.頁番号
                        ''頁番号
                        intData = Me.GetInteger(datVoter("頁番号"))

                        If intData >= 0 Then

                            Me.txtPageNum.Text = AppGlobal.Format.ToStringNumber((intData), Me.Mstバーコード書式(intIndex))

                        End If

                    Case BarcodeItemKind.行番号
                        ''行番号
                        intData = Me.GetInteger(datVoter("行番号"))

                        If intData >= 0 Then

                            Me.txtLineNum.Text = AppGlobal.Format.ToStringNumber((intData), Me.Mstバーコード書式(intIndex))

                        End If

                    Case BarcodeItemKind.性別コード
                        ''性別
                        intData = Me.GetInteger(datVoter("性別"))

                        If intData >= 0 Then

                            Me.txtGenderCode.Text = AppGlobal.Format.ToStringNumber((intData), Me.Mstバーコード書式(intIndex))

                        End If

                    Case BarcodeItemKind.執行日ID
                        ''執行日ID
                        intData = Me.GetInteger(datVoter("執行日ID"))
                        If intData >= 0 Then
                            Me.txtExeDayID.Text = AppGlobal.Format.ToStringNumber((intData), Me.Mstバーコード書式(intIndex))
                        End If

                End Select

            Next intIndex

            ''　執行日
            If AppGlobal.System.AcceptExecuteDay <> AcceptExecuteDayKind.None Then

                ' The execution day is shown only when a display kind is configured and the date
                ' differs from Date.MinValue.
                datDate = Me.GetDate(datVoter("執行日"))

                If Date.Compare(datDate, Date.MinValue) <> 0 Then

                    strData = String.Empty
                    intCodeLength = 0

                    ' intCodeLength records the length each form is assumed to produce: 8 for
                    ' yyyyMMdd and 7 for the numeric-era gyyMMdd.
                    Select Case AppGlobal.System.AcceptExecuteDay

                        Case AcceptExecuteDayKind.GG
                            strData = AppGlobal.Format.ToGG((datDate), "yyyyMMdd")
                            intCodeLength = 8

                        Case AcceptExecuteDayKind.JP
                            ''和暦
                            strData = AppGlobal.Format.ToJP((datDate), "gyyMMdd", EraNameTextKind.NUMBER)
                            intCodeLength = 7

                    End Select


                    ' The text is fitted to the configured width. An equal width keeps it as is,
                    ' and a wider one pads with zeros: JP length 7 at width 9 gives two leading
                    ' zeros. A narrower positive width keeps the rightmost characters: width 6
                    ' drops the first one. Zero or less changes nothing.
                    Select Case AppGlobal.System.AcceptPlaceExecuteDay

                        Case intCodeLength

                            Me.txtExecuteDay.Text = strData

                        Case Is > intCodeLength

                            Me.txtExecuteDay.Text = strData.PadLeft(AppGlobal.System.AcceptPlaceExecuteDay, "0"c)

                        Case Is > 0

                            Me.txtExecuteDay.Text = strData.Substring(strData.Length - AppGlobal.System.AcceptPlaceExecuteDay)

                    End Select

                End If

            End If

            ''市区町村名
            If AppGlobal.System.AcceptShowTownName = True Then
                ''使用する場合

                strData = Me.GetString(datVoter("項目２"))

                ' An empty town name leaves the label's current text in place.
                If String.IsNullOrEmpty(strData) = False Then

                    Me.lblTownName.Text = strData

                End If

            End If

        Catch exp As Exception

            ' Any failure while filling the fields is reported and the function returns False.
            Me.ShowErrorBox(AppGlobal.User, "検索結果の表示中にエラーが発生しました。", exp)

            showDataNumbers = False

        End Try

    End Function

#End Region

End Class
