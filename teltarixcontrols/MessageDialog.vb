' Builds client-side JavaScript strings that open jQuery-style alert and confirm dialogs with a
' sound, for a caller to emit into a page. ShowInformation and the ShowQuestion overloads fill
' missing arguments with defaults and pass down to one full form each. That form picks a title,
' composes the message, and wraps the dialog call between code that creates an audio element and
' code that plays it. The ShowQuestion form takes its dialog colors from SetFormColor, which reads
' the owner form's theme color. MessageSourceVisible is only stored and returned here.
Imports System.Drawing
Imports System.Web.UI

Public Class MessageDialog

    ''' <summary>メッセージに表示される書き仕記述を、コンストラクタで制御する</summary>
    Dim mMessageSourceVisible As Boolean = True

    ''' <summary>メッセージに表示される書き仕記述を、プロパティ　　　　　　　　　　　　　　　　</summary>
    Public Property MessageSourceVisible() As Boolean
        Get
            Return Me.mMessageSourceVisible
        End Get
        Set(ByVal value As Boolean)
            Me.mMessageSourceVisible = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the owner's ThemaSubBackColor as HTML color text from ColorTranslator.ToHtml when
    ''' the owner is a FormBasisAcceptBase. It returns an empty string when the owner is Nothing or
    ''' any other control, so callers must handle an empty result.
    ''' </summary>
    Public Function SetFormColor(ByRef frmOwner As Control) As String
        Dim strret As String = String.Empty
        Dim bolRet As Boolean = False
        If Not frmOwner Is Nothing Then
            If TypeOf frmOwner Is FormBasisAcceptBase Then
                Dim FormAccept As FormBasisAcceptBase = CType(frmOwner, FormBasisAcceptBase)
                strret = ColorTranslator.ToHtml(FormAccept.ThemaSubBackColor)
                bolRet = True
            End If
        End If
        Return strret
    End Function

    ''' <summary>
    ''' ■エラーのメッセージダイアログを表示する。
    ''' </summary>
    Public Function ShowInformation(ByVal frmOwner As Control, ByRef strMsgText As String) As String
        ' Passing Nothing as the title makes the full overload fall back to the default system
        ' title.
        Return Me.ShowInformation(frmOwner, strMsgText, Nothing)
    End Function
    ''' <summary>
    ''' ■エラーのメッセージダイアログを表示する。
    ''' </summary>
    Public Function ShowInformation(ByVal frmOwner As Control, ByRef strMsgText As String, ByRef strTitle As String) As String

        Dim stralert As String = Nothing
        Dim strMsgtext1 As String = strMsgText

        Dim strtitle1 As String = String.Empty
        '画面表示用文字
        Dim colBack As Integer = 0
        Dim strtxt1, strtxtsound, strtxtsound2 As String
        strtxt1 = String.Empty
        strtxtsound = String.Empty
        strtxtsound2 = String.Empty

        ' A title that is Nothing or has zero length falls back to "当日投票システム". Both checks are
        ' needed because reading Length on Nothing would throw.
        If Not strTitle Is Nothing Then
            If strTitle.Length > 0 Then
                strtitle1 = strTitle
            Else
                strtitle1 = "当日投票システム"
            End If
        Else
            strtitle1 = "当日投票システム"
        End If

        ''jquery confirm
        strtxt1 = "jAlert('" + (strMsgtext1 + ("', '" + (strtitle1 + "'")))
        ' colBack stays 0, so both colors come out as '#0'. For example, message "A" with no title
        ' yields jAlert('A', '当日投票システム',{background: '#0',btnbackground:'#0'});.
        strtxt1 += ",{background: '#" & colBack & "'"
        strtxt1 += ",btnbackground:'#" & colBack & "'});"

        ''ポップアップダイアログのサウンド
        strtxtsound += "var audioInfo = document.createElement('audio');"
        strtxtsound += "audioInfo.setAttribute('src', 'sound/asterisk.mp3');"
        strtxtsound2 += "audioInfo.play();"

        ' The order matters: the audioInfo declaration must come before play(), and the dialog
        ' call sits between them, so the sound starts right after the alert is issued.
        stralert = strtxtsound + strtxt1 + strtxtsound2

        Return stralert
    End Function

    ''' <summary>
    ''' ■質問のメセージダイアログを表示する.
    ''' </summary>
    Public Function ShowQuestion(ByVal frmOwner As Control, ByRef strMsgText As String, _
                                 ByRef bolFocusOK As Boolean) As String
        ' Defaults the icon to SYS_QUESTION. The chain of overloads then sets bolNonFocus to
        ' False, the title to Nothing and the details to Nothing before reaching the
        ' seven-argument form.
        Return Me.ShowQuestion(frmOwner, strMsgText, bolFocusOK, MessageIconKind.SYS_QUESTION)
    End Function

    ''' <summary>
    ''' ■質問のメセージダイアログを表示する.
    ''' </summary>
    Public Function ShowQuestion(ByVal frmOwner As Control, ByRef strMsgText As String, _
                                 ByRef bolFocusOK As Boolean, ByVal icoKind As MessageIconKind) As String
        Return Me.ShowQuestion(frmOwner, strMsgText, bolFocusOK, icoKind, False)
    End Function

    ''' <summary>
    ''' ■メッセージダイアログを表示する.
    ''' </summary>
    ''' <param name="frmOwner">表示する先のフォーム</param>
    ''' <param name="strMsgText">表示するメッセージ文字列</param>
    ''' <param name="bolFocusOK">"OK"ボタンにフォーカスを与えるか否か</param>
    ''' <param name="icoKind">表示するアイコンの種類</param>
    Public Function ShowQuestion(ByVal frmOwner As Control, ByRef strMsgText As String, _
                                 ByRef bolFocusOK As Boolean, ByRef icoKind As MessageIconKind, ByRef bolNonFocus As Boolean) As String

        Return Me.ShowQuestion(frmOwner, strMsgText, Nothing, bolFocusOK, icoKind, bolNonFocus)

    End Function

    ''' <summary>
    ''' ■エラーのメッセージ
    ''' </summary>
    Public Function ShowQuestion(ByVal frmOwner As Control, _
                                 ByRef strMsgText As String, _
                                 ByRef strTitle As String, _
                                 ByRef bolFocusOK As Boolean, _
                                 ByRef icoKind As MessageIconKind, _
                                 ByRef bolNonFocus As Boolean) As String
        Return Me.ShowQuestion(frmOwner, strMsgText, strTitle, bolFocusOK, icoKind, bolNonFocus, Nothing)
    End Function

    ''' <summary>
    ''' ■エラーのメッセージ
    ''' </summary>
    Public Function ShowQuestion(ByVal frmOwner As Control, _
                                 ByRef strMsgText As String, _
                                 ByRef strTitle As String, _
                                 ByRef bolFocusOK As Boolean, _
                                 ByRef icoKind As MessageIconKind, _
                                 ByRef bolNonFocus As Boolean, _
                                 ByRef strDetails As String) As String

        ' When the owner is not a FormBasisAcceptBase, SetFormColor returns an empty color, which
        ' is replaced here by "#0" so the script never carries an empty color value.
        Dim strLabelColor As String = Me.SetFormColor(frmOwner)
        If strLabelColor.Equals(String.Empty) = True Then
            strLabelColor = "#0"
        End If

        Dim stralert As String = String.Empty
        Dim strMsgtext1 As String = strMsgText
        Dim strtitle1 As String = String.Empty
        Dim strtxt1, strtxtsound, strtxtsound2 As String
        strtxt1 = String.Empty
        strtxtsound = String.Empty
        strtxtsound2 = String.Empty

        If Not strTitle Is Nothing Then
            If strTitle.Length > 0 Then
                strtitle1 = strTitle
            Else
                strtitle1 = "当日投票システム"
            End If
        Else
            strtitle1 = "当日投票システム"
        End If

        ' Details are appended only when they are non-empty, joined to the message by an HTML line
        ' break tag. For example, "Save?" with details "3 rows" becomes "Save?<br>3 rows".
        If Not strDetails Is Nothing Then
            If strDetails.Length > 0 Then
                strMsgtext1 = strMsgtext1 & "<br>" & strDetails
            End If
        End If

        ''jquery confirm 
        strtxt1 = "jConfirm('" + (strMsgtext1 + ("', '" + (strtitle1 + "'")))
        strtxt1 += ",{background: '" + strLabelColor & "'"
        ' The callback body is empty, so this script passes the user's answer nowhere.
        strtxt1 += ",btnbackground:'" + strLabelColor & "'}, function(r) {});"

        ''ポップアップダイアログのサウンド
        strtxtsound += "var audioInfo = document.createElement('audio');"
        ' Uses the same audio pattern as ShowInformation, but with question.mp3 instead of
        ' asterisk.mp3.
        strtxtsound += "audioInfo.setAttribute('src', 'sound/question.mp3');"
        strtxtsound2 += "audioInfo.play();"

        stralert = strtxtsound + strtxt1 + strtxtsound2

        Return stralert

    End Function


End Class
