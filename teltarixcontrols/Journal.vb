' Keeps a short scrolling history of entries, each a time, a name and a state, in a three-column
' web Table. The Table's rows hold labels with IDs lblBasisTime{n}, lblBasisName{n} and
' lblBasisState{n}. The constructor hands control to LoadEvent, which does one of two things: it
' reads limits from the row-0 labels and appends its state to the caller's ArrayList in DataNum
' order, or, when the flag is set and the list is non-empty, restores that state and rebinds the
' labels. AddItem puts each new entry on row 0, shifting older ones down, then writes the labels
' and last-entry keys back into the list. Nothing changes unless mIsInitialize is True.
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Drawing.Text
Imports System.Web.UI.WebControls

Public Class Journal
    Private Const JOURNAL_PUT_PRIORITY As Integer = 5               'ﾏﾆｭｱﾙ表示優先度
    ''' <summary>
    ''' AddItem uses this value as an index into the journal list; 10 is the position of
    ''' DataNum.表示行数, where LoadEvent stores the row count, so the two must stay equal.
    ''' </summary>
    Private Const JOURNAL_PUT_MARGIN As Integer = 10                'ﾏﾆｭｱﾙ表示行数
    Private Const JOURNAL_PUT_ONTOP_IGNORE As Integer = 20          '仮解除値
    Private Const SCREEN_PADDING As Integer = 3                     '取造作スクリーン両端余白
    Private Const FORM_PADDING As Integer = 2                       'フォーム枠両端余白大きさ
    Private Const LABEL_MARGIN As Integer = 2                       'ラベル間を埋める大きさ
    Private Const LABEL_MAXLENGTH_NAME_MIN As Integer = 6           '日本語の名称読み取りおよそ最小
    Private Const COLOR_RGB_ADD As Integer = 50                     '文字･背景色判定ライン
    Private Const COLOR_DARK_FORE As Integer = -1                   '背景暗時白文字
    Private Const COLOR_LIHGT_FORE As Integer = -16777216           '背景明時黒文字
    Private Const FORM_BORDER_WIDTH As Integer = 1                  'ﾌｫｰﾑ枠色幅1ピクセル

    Private JOURNAL_BACK_COLOR As Color = Color.White      '標準背景色
    Private JOURNAL_FORE_COLOR As Color = Color.Black      '標準文字色

    ''' <summary>
    ''' 初期化の有無
    ''' </summary>
    ''' <remarks></remarks>
    Private mIsInitialize As Boolean = False

    ''' <summary>
    ''' 時刻ラベル
    ''' </summary>
    ''' <remarks></remarks>
    Private mLabelTime() As Label = Nothing

    ''' <summary>
    ''' 氏名ラベル
    ''' </summary>
    ''' <remarks></remarks>
    Private mLabelName() As Label = Nothing

    ''' <summary>
    ''' 状態ラベル
    ''' </summary>
    ''' <remarks></remarks>
    Private mLabelState() As Label = Nothing

    ''' <summary>
    ''' 最後に実行した個人番号
    ''' </summary>
    ''' <remarks></remarks>
    Private mLastPersonNumber As Long

    ''' <summary>
    ''' 最後に実行した名簿区分
    ''' </summary>
    ''' <remarks></remarks>
    Private mLastListKindCode As String

    ''' <summary>
    ''' 最後に実行した執行日
    ''' </summary>
    ''' <remarks></remarks>
    Private mLastExecuteDay As DateTime

    ''' <summary>
    ''' 氏名ラベルの最大文字数
    ''' </summary>
    ''' <remarks></remarks>
    Private mMaxLengthName As Integer

    ''' <summary>
    ''' 状態ラベルの最大文字数
    ''' </summary>
    ''' <remarks></remarks>
    Private mMaxLengthState As Integer

    ''' <summary>
    ''' 時刻ラベルの書式
    ''' </summary>
    ''' <remarks></remarks>
    Private mFormatTime As String

    ''' <summary>
    ''' スクリーン領域
    ''' </summary>
    ''' <remarks></remarks>
    Private mScreenArea As Rectangle = Nothing

    ''' <summary>
    ''' 表示フォームマウス相対座標X
    ''' </summary>
    ''' <remarks></remarks>
    Private mFormMouseX As Integer = 0

    ''' <summary>
    ''' 表示フォームマウス相対座標Y
    ''' </summary>
    ''' <remarks></remarks>
    Private mFormMouseY As Integer = 0

    ''' <summary>
    ''' 列挙型定義：ｱｲﾃﾑ配列用引数
    ''' </summary>
    ''' <remarks></remarks>
    Public Enum DataNum

        ''' <summary>
        ''' 初期化有無
        ''' </summary>
        ''' <remarks></remarks>
        初期化有無
        ''' <summary>
        ''' 氏名最大文字数
        ''' </summary>
        ''' <remarks></remarks>
        氏名最大文字数
        ''' <summary>
        ''' 状態最大文字数
        ''' </summary>
        ''' <remarks></remarks>
        状態最大文字数
        ''' <summary>
        ''' 時刻書式
        ''' </summary>
        ''' <remarks></remarks>
        時刻書式
        ''' <summary>
        ''' 時刻ラベル
        ''' </summary>
        ''' <remarks></remarks>
        時刻ラベル
        ''' <summary>
        ''' 氏名ラベル
        ''' </summary>
        ''' <remarks></remarks>
        氏名ラベル
        ''' <summary>
        ''' 状態ラベル
        ''' </summary>
        ''' <remarks></remarks>
        状態ラベル
        ''' <summary>
        ''' 最後に実行した個人番号
        ''' </summary>
        ''' <remarks></remarks>
        個人番号
        ''' <summary>
        ''' 最後に実行した名簿区分
        ''' </summary>
        ''' <remarks></remarks>
        名簿区分
        ''' <summary>
        ''' 最後に実行した執行日
        ''' </summary>
        ''' <remarks></remarks>
        執行日
        ''' <summary>
        ''' 表示行数
        ''' </summary>
        ''' <remarks></remarks>
        表示行数
    End Enum

    ''' <summary>
    ''' 仮受付履歴を使用できるか返す
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared ReadOnly Property IsUsable() As Boolean
        Get
            ' LoadEvent exits before initializing when this is False, and AddItem then ignores
            ' every call.
            If Not AppGlobal.System Is Nothing AndAlso 0 < AppGlobal.System.AcceptHistoryCount Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property


    ''' <summary>
    ''' コンストラクタ
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New(ByRef objPersonalFontFamily As FontFamily _
                , ByRef frmCallOwner As System.Web.UI.Control _
                , ByRef pJournal As System.Web.UI.WebControls.Table _
                , ByRef pstFlog As Boolean _
               , ByRef initDataList As ArrayList)
        'メソッド呼び込み：【メソッド】ラベルロード
        LoadEvent(pJournal, pstFlog, initDataList)
    End Sub

    ''' <summary>
    ''' フォーム用データを追加します
    ''' </summary>
    ''' <param name="intPersonNumber">追加する項目：個人番号</param>
    ''' <param name="strListKindCode">追加する項目：名簿種別コード</param>
    ''' <param name="datExecuteDay">追加する項目：執行日</param>
    ''' <param name="datTime">追加する項目：時刻</param>
    ''' <param name="strName">追加する項目：氏名</param>
    ''' <remarks></remarks>
    Public Sub AddItem(ByRef intPersonNumber As Long _
                       , ByRef strListKindCode As String _
                       , ByRef datExecuteDay As DateTime _
                       , ByVal datTime As DateTime _
                       , ByVal strName As String _
                       , ByRef dspTable As System.Web.UI.WebControls.Table _
                       , ByRef lstJournal As ArrayList)
        ' An uninitialized journal ignores the call; otherwise it forwards with an empty state, so
        ' this overload never completes a row in place, because that needs a non-empty state and
        ' UpFlg stays False.
        If Not mIsInitialize Then
        Else
            AddItem(intPersonNumber _
                        , strListKindCode _
                        , datExecuteDay _
                        , datTime _
                        , strName _
                        , String.Empty _
                        , dspTable _
                        , lstJournal)

        End If
    End Sub

    ''' <summary>
    ''' フォーム用データを追加します
    ''' </summary>
    ''' <param name="lngPersonNumber">追加する項目：個人番号</param>
    ''' <param name="strListKindCode">追加する項目：名簿種別コード</param>
    ''' <param name="datExecuteDay">追加する項目：執行日</param>
    ''' <param name="datTime">追加する項目：時刻</param>
    ''' <param name="strName">追加する項目：氏名</param>
    ''' <param name="strState">追加する項目：状態</param>
    ''' <remarks></remarks>
    Public Sub AddItem(ByRef lngPersonNumber As Long _
                       , ByRef strListKindCode As String _
                       , ByRef datExecuteDay As DateTime _
                       , ByVal datTime As DateTime _
                       , ByVal strName As String _
                       , ByVal strState As String _
                       , ByRef dspTable As System.Web.UI.WebControls.Table _
                       , ByRef lstJournal As ArrayList _
                       , Optional ByVal UpFlg As Boolean = False)

        ' Every call is ignored until LoadEvent has set or restored mIsInitialize, leaving the
        ' table and list untouched.
        If Not mIsInitialize Then
        Else
            '氏名･状態入力制限の都合
            '最大文字数を超えた文字列については、一旦切り出す
            If strName.Length > mMaxLengthName Then
                ' The limits are the lengths of the row-0 template texts read at first load; e.g.
                ' with a 6-character template name label, a 10-character name keeps only its first
                ' 6 characters. strName and strState must not be Nothing, or Length throws.
                strName = strName.Substring(0, mMaxLengthName)
            End If
            If strState.Length > mMaxLengthState Then
                strState = strState.Substring(0, mMaxLengthState)
            End If

            '列番号の定義
            Dim lblIndex As Integer

            '追加するデータともっとも新しいデータが同じタイプのデータであるか
            Dim isUpdate As Boolean = False

            ' Long.MinValue is the value LoadEvent sets while no entry has been added yet.
            If mLastPersonNumber <> Long.MinValue Then
                'データが存在する状態で実行
                '前回と同じデータの場合のみ、更新フラグを立てる
                If lngPersonNumber = mLastPersonNumber And strListKindCode.Equals(mLastListKindCode) And datExecuteDay.Equals(mLastExecuteDay) Then
                    '状態が未入力の場合のみ
                    If String.IsNullOrEmpty(mLabelState(0).Text) And Not String.IsNullOrEmpty(strState) Then
                        ' Same person, list kind and execute day, with row 0 still lacking a state
                        ' and the new entry carrying one, completes row 0 in place instead of
                        ' pushing a row; e.g. an entry with an empty state followed by the same
                        ' keys with a state gives one row, not two. The And operators do not
                        ' short-circuit, so strListKindCode.Equals always runs and strListKindCode
                        ' must not be Nothing.
                        isUpdate = True
                    End If
                End If
            Else
                '初回実行時は、引数を最優先する
                isUpdate = UpFlg
            End If

            Dim formatedTime As String

            '更新フラグが立っていないときのみ、最上行に詰める
            If Not isUpdate Then
                '一行下げる
                For lblIndex = mLabelTime.Length - 1 To 1 Step -1
                    ' Copies text from the bottom up so each row takes the old text of the row
                    ' above before that row is overwritten, and the last row's text is dropped;
                    ' e.g. rows A, B, C become A, A, B before row 0 receives the new entry.
                    mLabelTime(lblIndex).Text = mLabelTime(lblIndex - 1).Text
                    mLabelName(lblIndex).Text = mLabelName(lblIndex - 1).Text
                    mLabelState(lblIndex).Text = mLabelState(lblIndex - 1).Text
                Next
            End If

            '最上行にデータを入れる
            formatedTime = String.Empty
            ' DateTime.MinValue stands for no time and leaves the time column blank.
            If Not datTime = DateTime.MinValue Then
                ' mFormatTime is the row-0 time label's text at first load, used as the format
                ' string, with AppGlobal.Format.FormatGG as the format provider.
                formatedTime = datTime.ToString(mFormatTime, AppGlobal.Format.FormatGG)
            End If
            ' Row 0 always holds the newest entry, whether the older rows were shifted down or row
            ' 0 is being overwritten in place.
            mLabelTime(0).Text = formatedTime
            mLabelName(0).Text = strName
            mLabelState(0).Text = strState

            '最後に入れたデータを保存する
            mLastPersonNumber = lngPersonNumber
            mLastListKindCode = strListKindCode
            mLastExecuteDay = datExecuteDay

            'ラベルを一行ずつ下に移
            Dim put_margin As Integer = lstJournal(JOURNAL_PUT_MARGIN)
            ' put_margin, read just above, is the row count LoadEvent stored at DataNum.表示行数 on
            ' first load; the loop indexes the label arrays up to put_margin - 1, so it must not
            ' exceed their current length, which comes from AcceptHistoryCount.
            Dim hsData As New Hashtable

            'テーブル側の表示が切れることを考慮し、利用可能件数ラベル数の表示件数分ループする
            For i As Integer = 0 To put_margin - 1
                'テーブル行セル内がラベル以外だと、ラベルのTextプロパティを入力した値まで
                'だだし行は一行ずつ下げて再度描写するため、ラベルは新規作成
                Dim lblTime As New Web.UI.WebControls.Label
                Dim lblName As New Web.UI.WebControls.Label
                Dim lblState As New Web.UI.WebControls.Label

                'テーブル行数が表示件数以上ならその行を表示
                If i <= dspTable.Rows.Count - 1 Then
                    ' Existing rows must hold labels with these IDs; FindControl's result replaces
                    ' the new Label, and the array text is copied into it so the rendered table
                    ' matches the shifted arrays.
                    lblTime = dspTable.Rows(i).Cells(0).FindControl("lblBasisTime" & i)
                    lblName = dspTable.Rows(i).Cells(1).FindControl("lblBasisName" & i)
                    lblState = dspTable.Rows(i).Cells(2).FindControl("lblBasisState" & i)

                    lblTime.Text = mLabelTime(i).Text
                    lblName.Text = mLabelName(i).Text
                    lblState.Text = mLabelState(i).Text

                    hsData(lblTime.ID) = lblTime.Text
                    hsData(lblName.ID) = lblName.Text
                    hsData(lblState.ID) = lblState.Text
                    'テーブル行数が表示件数行数に満たない場合は行を追加
                Else
                    ' Rows missing from the table are built with as many cells as row 0, so
                    ' dspTable needs at least one row; the first three cells receive the time,
                    ' name and state labels.
                    Dim rw As New Web.UI.WebControls.TableRow

                    For j As Integer = 0 To dspTable.Rows(0).Cells.Count - 1
                        Dim cell As New Web.UI.WebControls.TableCell
                        Dim lbl As New Web.UI.WebControls.Label

                        If j = 0 Then
                            ' The IDs follow the pattern FindControl searches for, so rows added
                            ' here are found on later calls.
                            lbl.ID = "lblBasisTime" & i
                            lbl.Text = mLabelTime(i).Text
                        ElseIf j = 1 Then
                            lbl.ID = "lblBasisName" & i
                            lbl.Text = mLabelName(i).Text
                        ElseIf j = 2 Then
                            lbl.ID = "lblBasisState" & i
                            lbl.Text = mLabelState(i).Text
                            cell.Attributes.Add("align", "right")
                        End If

                        '配列にコントロールのdata()を追加
                        hsData(lbl.ID) = lbl.Text
                        cell.Controls.Add(lbl)
                        rw.Cells.Add(cell)
                    Next
                    '行をテーブルに追加
                    dspTable.Rows.Add(rw)
                End If
            Next

            ' Writes the arrays and last-entry keys back at their DataNum positions, so a Journal
            ' built later from this list with the flag set resumes from this state; the limits,
            ' format and row count keep the values stored at first load.
            lstJournal(DataNum.時刻ラベル) = mLabelTime
            lstJournal(DataNum.氏名ラベル) = mLabelName
            lstJournal(DataNum.状態ラベル) = mLabelState
            lstJournal(DataNum.個人番号) = mLastPersonNumber
            lstJournal(DataNum.名簿区分) = mLastListKindCode
            lstJournal(DataNum.執行日) = mLastExecuteDay

        End If
    End Sub


    ''' <summary>
    ''' リスト用のデータを読込します
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub LoadEvent(ByRef pJournal As System.Web.UI.WebControls.Table _
                          , ByRef pstFlog As Boolean _
                          , ByRef initDataList As ArrayList)

        '初期化有無を初期化する
        mIsInitialize = False

        '仮受付履歴を使用しない場合は終了
        If Not Me.IsUsable Then
            ' mIsInitialize stays False here, so AddItem will do nothing.
            Exit Sub
        End If

        ' With the flag set, state is rebuilt from a list filled by an earlier load; an empty list
        ' leaves the journal uninitialized.
        If pstFlog Then
            If initDataList.Count > 0 Then
                '表示行数しか初期化しないため、他の値はinitDataから引き継ぐ
                Dim backTable As Integer = pJournal.Rows.Count
                ' Each list position is matched to its DataNum member, so the order used when the
                ' list was filled must follow the enum exactly; values are converted on
                ' assignment.
                For i As Integer = 0 To initDataList.Count - 1
                    Select Case i
                        Case DataNum.初期化有無
                            mIsInitialize = initDataList(i)
                        Case DataNum.氏名最大文字数
                            mMaxLengthName = initDataList(i)
                        Case DataNum.状態最大文字数
                            mMaxLengthState = initDataList(i)
                        Case DataNum.時刻書式
                            mFormatTime = initDataList(i)
                        Case DataNum.時刻ラベル
                            mLabelTime = initDataList(i)
                        Case DataNum.氏名ラベル
                            mLabelName = initDataList(i)
                        Case DataNum.状態ラベル
                            mLabelState = initDataList(i)
                        Case DataNum.個人番号
                            mLastPersonNumber = initDataList(i)
                        Case DataNum.名簿区分
                            mLastListKindCode = initDataList(i)
                        Case DataNum.執行日
                            mLastExecuteDay = initDataList(i)
                        Case DataNum.表示行数
                            backTable = initDataList(i)
                    End Select
                Next

                '現在の表示件数を取得
                Dim cnt As Integer = AppGlobal.System.AcceptHistoryCount
                ' ReDim without Preserve replaces the restored label arrays with empty ones sized
                ' to the current AcceptHistoryCount; they are refilled from pJournal below, so the
                ' bound labels come from the table, not from the list.
                ReDim mLabelTime(cnt - 1)
                ReDim mLabelName(cnt - 1)
                ReDim mLabelState(cnt - 1)

                'テーブルの行数が表示件数より多い場合は、非表示に設定
                If cnt < pJournal.Rows.Count Then
                    ' Rows past the configured count are hidden, not removed; e.g. with 5 rows and
                    ' a count of 3, rows 3 and 4 are hidden.
                    For i As Integer = pJournal.Rows.Count - 1 To 0 Step -1
                        If i > cnt - 1 Then
                            pJournal.Rows(i).Visible = False
                        End If
                    Next
                End If

                For i As Integer = 0 To cnt - 1
                    Dim lblTime As New Web.UI.WebControls.Label
                    Dim lblName As New Web.UI.WebControls.Label
                    Dim lblState As New Web.UI.WebControls.Label

                    ' Rows already in the table are bound by label ID; missing rows up to the
                    ' count are created with empty labels, using row 0 as the cell-count template,
                    ' so pJournal must have at least one row.
                    If pJournal.Rows.Count - 1 >= i Then
                        lblTime = pJournal.Rows(i).Cells(0).FindControl("lblBasisTime" & i)
                        lblName = pJournal.Rows(i).Cells(1).FindControl("lblBasisName" & i)
                        lblState = pJournal.Rows(i).Cells(2).FindControl("lblBasisState" & i)

                        ' Row 0 is blanked on this path only while no entry has been added. AddItem's
                        ' in-place update test reads mLabelState(0).Text, so this decides whether the
                        ' next entry for the same person overwrites row 0 or pushes a new row.
                        If i = 0 AndAlso mLastPersonNumber = Long.MinValue Then
                            lblTime.Text = String.Empty
                            lblName.Text = String.Empty
                            lblState.Text = String.Empty
                        End If

                        mLabelTime(i) = lblTime
                        mLabelName(i) = lblName
                        mLabelState(i) = lblState
                    Else
                        Dim rw As New Web.UI.WebControls.TableRow

                        For j As Integer = 0 To pJournal.Rows(0).Cells.Count - 1
                            Dim cell As New Web.UI.WebControls.TableCell
                            Dim lbl As New Web.UI.WebControls.Label

                            lbl.Text = String.Empty

                            If j = 0 Then
                                lbl.ID = "lblBasisTime" & i
                                mLabelTime(i) = lbl
                            ElseIf j = 1 Then
                                lbl.ID = "lblBasisName" & i
                                mLabelName(i) = lbl
                            ElseIf j = 2 Then
                                lbl.ID = "lblBasisState" & i
                                mLabelState(i) = lbl
                                cell.Attributes.Add("align", "right")
                            End If

                            cell.Controls.Add(lbl)
                            rw.Cells.Add(cell)
                        Next
                        pJournal.Rows.Add(rw)
                    End If
                Next
            End If

        Else
            '氏名の最大文字数を取得
            mMaxLengthName = CType(pJournal.Rows(0).Cells(1).FindControl("lblBasisName" & 0), Web.UI.WebControls.Label).Text.Length

            '状態の最大文字数を取得
            mMaxLengthState = CType(pJournal.Rows(0).Cells(2).FindControl("lblBasisState" & 0), Web.UI.WebControls.Label).Text.Length

            '時刻書式を取得
            mFormatTime = CType(pJournal.Rows(0).Cells(0).FindControl("lblBasisTime" & 0), Web.UI.WebControls.Label).Text

            '現在の表示件数を取得
            Dim cnt As Integer = AppGlobal.System.AcceptHistoryCount
            ' The limits and format were just read from the row-0 labels' template text: its
            ' length caps names and states in AddItem, and the time label's text becomes the
            ' format string. Row 0 is cleared below, so these reads must come first.
            ReDim mLabelTime(cnt - 1)
            ReDim mLabelName(cnt - 1)
            ReDim mLabelState(cnt - 1)

            'テーブルの行数が表示件数より多い場合は、非表示に設定
            If cnt < pJournal.Rows.Count Then
                For i As Integer = pJournal.Rows.Count - 1 To 0 Step -1
                    If i > cnt - 1 Then
                        pJournal.Rows(i).Visible = False
                    End If
                Next
            End If

            'ラベルのコントロールを配列に格納
            For i As Integer = 0 To cnt - 1
                Dim lblTime As New Web.UI.WebControls.Label
                Dim lblName As New Web.UI.WebControls.Label
                Dim lblState As New Web.UI.WebControls.Label

                If pJournal.Rows.Count - 1 >= i Then
                    lblTime = pJournal.Rows(i).Cells(0).FindControl("lblBasisTime" & i)
                    lblName = pJournal.Rows(i).Cells(1).FindControl("lblBasisName" & i)
                    lblState = pJournal.Rows(i).Cells(2).FindControl("lblBasisState" & i)

                    ' Row 0 is blanked after its template text was read, so that text never shows
                    ' as an entry.
                    If i = 0 Then
                        lblTime.Text = String.Empty
                        lblName.Text = String.Empty
                        lblState.Text = String.Empty
                    End If

                    mLabelTime(i) = lblTime
                    mLabelName(i) = lblName
                    mLabelState(i) = lblState
                Else
                    Dim rw As New Web.UI.WebControls.TableRow

                    For j As Integer = 0 To pJournal.Rows(0).Cells.Count - 1
                        Dim cell As New Web.UI.WebControls.TableCell
                        Dim lbl As New Web.UI.WebControls.Label

                        lbl.Text = String.Empty

                        If j = 0 Then
                            lbl.ID = "lblBasisTime" & i
                            mLabelTime(i) = lbl
                        ElseIf j = 1 Then
                            lbl.ID = "lblBasisName" & i
                            mLabelName(i) = lbl
                        ElseIf j = 2 Then
                            lbl.ID = "lblBasisState" & i
                            mLabelState(i) = lbl
                            cell.Attributes.Add("align", "right")
                        End If

                        cell.Controls.Add(lbl)
                        rw.Cells.Add(cell)
                    Next
                    pJournal.Rows.Add(rw)
                End If

            Next

            '最後に実行した個人番号の初期値を設定
            mLastPersonNumber = Long.MinValue

            '最後に実行した名簿種別コードの初期値を設定
            mLastListKindCode = String.Empty

            '最後に実行した執行日を設定
            mLastExecuteDay = Nothing

            '初期化が行われた状態に変更
            mIsInitialize = True

            ' Appended in DataNum order: the restore branch reads each position by that enum, and
            ' AddItem reads position 10 as its row count, so adding or reordering entries here
            ' needs the enum and JOURNAL_PUT_MARGIN changed alongside. Positions match the enum
            ' only when initDataList was empty before these calls.
            initDataList.Add(mIsInitialize)
            initDataList.Add(mMaxLengthName)
            initDataList.Add(mMaxLengthState)
            initDataList.Add(mFormatTime)
            initDataList.Add(mLabelTime)
            initDataList.Add(mLabelName)
            initDataList.Add(mLabelState)
            initDataList.Add(mLastPersonNumber)
            initDataList.Add(mLastListKindCode)
            initDataList.Add(mLastExecuteDay)
            initDataList.Add(cnt)
        End If
    End Sub

    ''' <summary>
    '''  背景色が変わった場合
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub Background_BackColorChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        For Labeli As Integer = 0 To mLabelName.Length - 1

        Next
    End Sub

    ''' <summary>
    ''' その他
    ''' </summary>
    ''' <param name="lblSrc"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function copyLabel(ByRef lblSrc As Label) As Label
        'ラベル作成
        Dim lbl As New Label
        ' Copies colors and text only; the new label gets no ID or size.
        lbl.BackColor = lblSrc.BackColor
        lbl.ForeColor = lblSrc.ForeColor
        lbl.Text = lblSrc.Text
        Return lbl
    End Function
    ''' <summary>
    ''' Clears the text and sets width and height from the Size, each integer becoming a pixel Unit.
    ''' </summary>
    Private Sub initializeLabel(ByRef lblTarget As Label, ByRef sizeLabel As Size)
        lblTarget.Text = String.Empty
        lblTarget.Width = sizeLabel.Width
        lblTarget.Height = sizeLabel.Height
    End Sub
End Class
