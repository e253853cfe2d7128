''' <summary>
''' Holds the fields of one error or message event and renders them as a multi-line, tab-separated
''' log entry. Callers set the Friend fields, then call ToLogText. Optional fields left Nothing are
''' omitted, while kind, time and operator are always written, even when empty.
''' </summary>
Public Class ErrorLogText

    '発生種別
    Friend ErrorKind As String = Nothing
    '発生日時
    Friend OccurTime As String = Nothing
    '操作者
    Friend OperateID As String = Nothing
    'タイトル
    Friend MessageTitle As String = Nothing
    '本文
    Friend MessageText As String = Nothing
    'エラー本文
    Friend ExMessage As String = Nothing
    'エラー発生個所
    Friend ExStackTrace As String = Nothing
    'SQLコマンド本文
    Friend SqlCmdText As String = Nothing
    'SQLコマンドパラメータ名
    Friend SqlCmdParameterName() As String = Nothing
    'SQLコマンドパラメータ値
    Friend SqlCmdParameterValue() As String = Nothing
    'メッセージ発生源
    Friend MessageSource As String = Nothing

    Public Function ToLogText() As String
        ' Each entry opens with a dashed separator so consecutive entries in a log stay visually
        ' distinct.
        Dim logText As String = "----------------------------------------"

        logText &= vbNewLine & "発生種別" & vbTab & ErrorKind
        logText &= vbNewLine & "発生日時" & vbTab & OccurTime
        logText &= vbNewLine & "操作ユーザー" & vbTab & OperateID
        If MessageTitle IsNot Nothing Then
            ' Line breaks in displayed text are replaced by spaces so the value stays on one
            ' label-tab-value line.
            logText &= vbNewLine & "表示タイトル" & vbTab & MessageTitle.Replace(vbNewLine, " ")
        End If
        If MessageText IsNot Nothing Then
            logText &= vbNewLine & "表示本文" & vbTab & MessageText.Replace(vbNewLine, " ")
        End If
        If ExMessage IsNot Nothing Then
            logText &= vbNewLine & "実行時エラー内容" & vbTab & ExMessage
        End If
        If ExMessage IsNot Nothing Then
            logText &= vbNewLine & "実行時エラー発生個所" & vbTab & ExStackTrace
        End If
        If SqlCmdText IsNot Nothing Then
            logText &= vbNewLine & "SQLコマンド" & vbTab & SqlCmdText
        End If
        If SqlCmdParameterName IsNot Nothing AndAlso SqlCmdParameterName.Length > 0 Then
            logText &= vbNewLine & "SQLコマンドパラメータ"
            ' Each parameter goes on its own tab-indented line as name = value, for example @id =
            ' 5.
            For i As Integer = 0 To SqlCmdParameterName.Length - 1
                logText &= vbNewLine & vbTab & SqlCmdParameterName(i) & " = " & SqlCmdParameterValue(i)
            Next
        End If
        If MessageSource IsNot Nothing Then
            logText &= vbNewLine & "ソース" & vbTab & MessageSource.Replace(vbNewLine, " ")
        End If

        ' Assigning to the function name sets the return value.
        ToLogText = logText
    End Function

End Class
