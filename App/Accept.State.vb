' Keeps the accept form's buttons in step with its processing state. The constructors store the
' default voter keys and set the form index and sub theme colour. Assigning State or
' EnabledAcceptBlink acts only when the value actually changes: a new State runs OnChangeState,
' which recalculates the enabled flag and CSS class of each button. That calculation uses
' FormState, the voter's user-ID restriction, the election grid's check boxes and the accept-input
' check. ShowMemo works only in the DATA state, and the colour-theme hooks are left empty.
Option Strict On
Option Explicit On

Imports System.Data.SqlClient
Imports System.Web.HttpContext
Imports System.Web.UI
Imports System.Web.UI.WebControls

''' <summary>
''' 有権者情報基順受付クラス
''' </summary>
Partial Public Class Accept
    Implements System.Web.SessionState.IRequiresSessionState

    '===デフォルトコンストラクタ
    Public Sub New()
        ' Chains to the three-argument constructor with Long.MinValue, an empty string and
        ' DateTime.MinValue, so a parameterless instance still gets the same form index and theme
        ' setup.
        Me.New(Long.MinValue, String.Empty, DateTime.MinValue)
    End Sub

    '===コンストラクタ(投票人番号とその他キー)
    '-------------------------------------------------------------------
    Public Sub New(ByVal lngPersonNumber As Long, ByVal strListKindCode As String, ByVal datExecuteDay As Date)
        MyBase.New()
        '選挙日程を決める
        mDefaultKeyPersonNumber = lngPersonNumber
        ' The three keys are only stored here; nothing in this constructor looks a voter up.
        mDefaultKeyListKindCode = strListKindCode
        mDefaultKeyExecuteDay = datExecuteDay

        Me.Index = FormIndex.当日_投票
        Me.ThemaSubBackColor = System.Drawing.ColorTranslator.FromHtml(THEMACOLOR)
    End Sub

#Region "コントロールの状態を表す内部クラス"

#End Region

#Region "プロパティー"
    '受付ボタンの点滅を有効にするかどうかのプロパティー
    Public Property EnabledAcceptBlink() As Boolean
        Get
            Return mEnabledAcceptBlink
        End Get
        Set(ByVal value As Boolean)
            ' Blinking is restarted only on a real change, so assigning the current value again
            ' does not call startAcceptButtonBlink.
            If (mEnabledAcceptBlink <> value) Then
                mEnabledAcceptBlink = value
                startAcceptButtonBlink()
            End If
        End Set
    End Property

    '処理状態を表すプロパティー
    Public Overloads Property State() As FormAcceptStateKind
        Get
            Return FormState
        End Get
        Set(ByVal value As FormAcceptStateKind)
            ' OnChangeState runs only on a transition, so setting the same state twice leaves the
            ' button states as they were.
            If (FormState <> value) Then
                FormState = value
                OnChangeState(value)
            End If

        End Set
    End Property

    '名簿表示部分のヘッダー文字列を取得設定するプロパティー
    Public Property ListHedderTextAccept() As String
        Get
            ' The header is read only when the grid has more than one column; otherwise an empty
            ' string is returned and the setter below silently does nothing.
            If Me.grdElectionList IsNot Nothing AndAlso Me.grdElectionList.Columns.Count > 1 Then
                Return Me.grdElectionList.Columns(ElectionCol.受付可否).HeaderText
            Else
                Return String.Empty
            End If
        End Get
        Set(ByVal value As String)
            If Me.grdElectionList IsNot Nothing AndAlso Me.grdElectionList.Columns.Count > 1 Then
                Me.grdElectionList.Columns(ElectionCol.受付可否).HeaderText = value
            End If

        End Set
    End Property

    '投票受付ボタンEnableプロパティー
    Protected Property buttonAcceptEnabled() As Boolean
        Get
            Return Me.btnAccept.Enabled
        End Get
        Set(ByVal value As Boolean)
            ' Keeps the image beside the accept button in step with it by adding or removing its
            ' disabled attribute.
            SetBtnEnable(btnAccept, value)
            If (value = True) Then
                imgAccept.Attributes.Remove("disabled")
            Else
                imgAccept.Attributes.Add("disabled", "disabled")
            End If

        End Set
    End Property

    '投票受付ボタンが押下可能なプロパティー
    Protected Overridable ReadOnly Property isCanAcceptButtonClick() As Boolean
        Get
            ' The rule runs in order: a locked button is never clickable. Otherwise the form must
            ' be in DATA. Then, when the selection column is visible, at least one election must
            ' be checked. Only then does hasAcceptInputControlValue(Nothing) decide.
            If (mLockAcceptButton = True) Then
                Return False
            Else
                If (Me.FormState = FormAcceptStateKind.DATA) Then
                    If (Not Me.isNeedElectionSelect OrElse Me.isElectionSelected = True) Then
                        Return hasAcceptInputControlValue(Nothing)
                    End If
                End If
                Return False
            End If
        End Get
    End Property

    '選挙が一つでも選択されているかどうかのプロパティー
    Protected ReadOnly Property isElectionSelected() As Boolean
        Get
            ' Returns False whenever selection is not required, which is why callers test Not
            ' isNeedElectionSelect first.
            If (Me.isNeedElectionSelect = True) Then
                Dim Row As GridViewRow
                For Each Row In grdElectionList.Rows
                    ' Expects the selection cell's second control to be a CheckBox; CType throws
                    ' if it is another control type.
                    If (Row.Cells(ElectionCol.選択).Controls IsNot Nothing AndAlso CType(Row.Cells(ElectionCol.選択).Controls(1), CheckBox).Checked = True) Then
                        Return True
                    End If
                Next
            End If
            Return False
        End Get
    End Property

    Protected ReadOnly Property isNeedElectionSelect() As Boolean
        Get
            ' Whether choosing an election is required depends only on whether the selection
            ' column is visible.
            If (grdElectionList.Columns.Count > 0 AndAlso grdElectionList.Columns(ElectionCol.選択) IsNot Nothing) Then
                Return grdElectionList.Columns(ElectionCol.選択).Visible
            Else
                Return False
            End If
        End Get
    End Property
#End Region

#Region "メソッド"
    '-------------------------------------------------------------------
    '用紙を閉じる場合にコールするメソッド
    '-------------------------------------------------------------------
    Public Sub Close()
        '二重クリック対応、===Start
        '以降の処理を受付ボタンの押下可能に制御するためのフラッグを設定
        mIsCloseMethod = True
        '二重クリック対応、===end
    End Sub

    ''' <summary>
    ''' 申し送りボタンを押した時の処理
    ''' </summary>
    Public Sub ShowMemo()
        ' Outside the DATA state the memo page is not opened. Passing False to Redirect does not
        ' end the response, so the rest of the page lifecycle still runs.
        If Me.State <> FormAcceptStateKind.DATA Then Exit Sub

        '申し送りのページに遷移
        Response.Redirect("AcceptMemo.aspx", False)

    End Sub
#End Region

#Region "オーバーライド メソッド/関数"
    '-------------------------------------------------------------------
    '処理状態が切り替わる時の処理
    '-------------------------------------------------------------------
    Protected Overridable Sub OnChangeState(ByRef enmState As FormAcceptStateKind)
        '有権者の状態
        Dim VoterState As InfoVoterState = Me.VoterState
        ' The voter state is read once and reused for every button below.
        Dim IsCanClick As Boolean

        ' Search is usable in both DATA and NODATA, while most of the other buttons need DATA.
        IsCanClick = FormState = FormAcceptStateKind.DATA Or FormState = FormAcceptStateKind.NODATA

        '検索
        If (IsCanClick = True) Then
            ' The CSS class and the enabled flag are set separately, so both must change together
            ' to keep the look and behaviour matched.
            Me.btnSearch.Attributes.Add("class", "btn  icw40")
        Else
            Me.btnSearch.Attributes.Add("class", "btn_mukou  icw40")
        End If

        SetBtnEnable(btnSearch, IsCanClick)
        '家族全員
        IsCanClick = (FormState = FormAcceptStateKind.DATA)

        If (IsCanClick = True) Then
            Me.btnFamily.Attributes.Add("class", "btn nonic")
        Else
            Me.btnFamily.Attributes.Add("class", "btn_mukou  nonic")
        End If
        SetBtnEnable(btnFamily, IsCanClick)

        '投票受付
        IsCanClick = Me.isCanAcceptButtonClick()

        'ユーザーIDの制限確認
        If (VoterState IsNot Nothing AndAlso VoterState.UserIDRestrictAccept = True) Then
            '操作の制限で当モードはない場合
            IsCanClick = False
            Me.btnAccept.Attributes.Add("class", "btn_mukou  icw40")
            imgAccept.Attributes.Add("disabled", "disabled")
        Else

            If (IsCanClick = True) Then
                Me.btnAccept.Attributes.Add("class", "btn icw40")
                imgAccept.Attributes.Remove("disabled")
            Else
                Me.btnAccept.Attributes.Add("class", "btn_mukou  icw40")
                imgAccept.Attributes.Add("disabled", "disabled")
            End If
        End If

        SetBtnEnable(btnAccept, IsCanClick)
        '領収書発行
        IsCanClick = Me.isCanAcceptButtonClick

        'ユーザーIDの制限確認
        If (VoterState IsNot Nothing AndAlso VoterState.UserIDRestrictAccept = True) Then
            '操作の制限で当モードはない場合
            btn5.Attributes.Add("class", "btn_mukou")
            IsCanClick = False
        Else

            If (IsCanClick = True) Then
                If (String.IsNullOrEmpty(Me.btn5.Text) = False AndAlso Me.mLockAcceptButton = False) Then
                    Me.btn5.Attributes.Add("class", "btn")
                Else
                    Me.btn5.Attributes.Add("class", "btn_mukou")
                    IsCanClick = False
                End If

            Else
                Me.btn5.Attributes.Add("class", "btn_mukou")
            End If
        End If


        SetBtnEnable(btn5, IsCanClick)


        '削除
        IsCanClick = (FormState = FormAcceptStateKind.DATA)

        'ユーザーIDの制限確認
        If (VoterState IsNot Nothing AndAlso VoterState.UserIDRestrictAccept = True) Then
            '操作の制限で当モードはない場合
            Me.btn8.Attributes.Add("class", "btn_mukou")
            IsCanClick = False
        Else

            If (IsCanClick = True) Then
                Me.btn8.Attributes.Add("class", "btn")
            Else
                Me.btn8.Attributes.Add("class", "btn_mukou")
            End If
        End If


        SetBtnEnable(btn8, IsCanClick)


        '投票取り消し
        IsCanClick = (FormState = FormAcceptStateKind.DATA)

        ' Unlike the other buttons, cancelling a vote also needs a VoterState. When it is Nothing,
        ' btn9 is disabled even in DATA.
        If (IsCanClick = True AndAlso VoterState IsNot Nothing AndAlso VoterState.UserIDRestrictAccept = False) Then

            Dim VotedCount As Integer = 0
            Dim gridRow As GridViewRow
            Dim blnChoice As Boolean

            ' Counts rows that are both checked and whose accept cell reads 投票済. For example, with
            ' three rows, two checked and one of those 投票済, the count is 1 and btn9 is enabled.
            For Each gridRow In Me.grdElectionList.Rows
                blnChoice = CType(gridRow.FindControl("chkChoice"), CheckBox).Checked
                If (blnChoice = True) Then
                    If (gridRow.Cells(ElectionCol.受付可否).Text = "投票済") Then
                        VotedCount += 1
                    End If
                End If
            Next

            If (VotedCount > 0) Then
                Me.btn9.Attributes.Add("class", "btn")
                SetBtnEnable(btn9, True)
            Else
                Me.btn9.Attributes.Add("class", "btn_mukou")
                SetBtnEnable(btn9, False)
            End If
        Else
            Me.btn9.Attributes.Add("class", "btn_mukou")
            SetBtnEnable(btn9, False)
        End If

        ' Runs after every button is set, so the print list sees the final state of this pass.
        InitializePrintListEnabled()

    End Sub

    '色テーマが変わったとき
    '-------------------------------------------------------------------
    Protected Overrides Sub OnChangeThemaColor(ByRef colThema As System.Drawing.Color)
    End Sub

    '前景色テーマが設定されるときの処理
    '-------------------------------------------------------------------
    Protected Overrides Sub OnChangeThemaForeColor(ByRef colThema As System.Drawing.Color)
    End Sub

    'フォーカス色を設定するときの処理
    '-------------------------------------------------------------------
    Protected Overrides Sub OnChangeThemaFocusColor(ByRef colThema As System.Drawing.Color)
    End Sub

    '副色テーマが変わったとき
    '-------------------------------------------------------------------
    Protected Overrides Sub OnChangeThemaSubBackColor(ByRef colThema As System.Drawing.Color)
    End Sub

    '副前景色テーマが設定されるときの処理
    '-------------------------------------------------------------------
    Protected Overrides Sub OnChangeThemaSubForeColor(ByRef colThema As System.Drawing.Color)
    End Sub

    '副フォーカス色を設定するときの処理
    '-------------------------------------------------------------------
    Protected Overrides Sub OnChangeThemaSubFocusColor(ByRef colThema As System.Drawing.Color)
    End Sub

    'フォーカス時の背景色が設定されるときの処理
    '-------------------------------------------------------------------
    Protected Overrides Sub OnChangeTextFocusBackColor(ByRef colFocus As System.Drawing.Color)
    End Sub

    '文字入力のフォーカス時の前景色が設定されるときの処理
    '-------------------------------------------------------------------
    Protected Overrides Sub OnChangeTextFocusForeColor(ByRef colFocus As System.Drawing.Color)
    End Sub

#End Region

End Class
