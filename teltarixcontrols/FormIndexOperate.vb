''' <summary>
''' Sorts integer form indexes into menu groups and dialog kinds through shared predicates that keep
''' no state. The hundreds digit of an index selects a FormKind, and finer checks match the index
''' divided by 10 against FormKindSub. Other predicates compare the whole index with FormIndex
''' values, and two of them also read AppGlobal.System.AcceptReissueAndVote.
''' </summary>
Public Class FormIndexOperate


    Private Enum FormKind
        期日前 = 1
        当日 = 2
        返戻 = 3
        不在 = 4
        帳票 = 5
        管理 = 6
        設定 = 7
        署名 = 8
    End Enum

    ''' <summary>
    ''' Each value is an index with its last digit dropped, so 41 covers indexes 410 to 419. The 管理
    ''' entries come out as 60 to 63.
    ''' </summary>
    Private Enum FormKindSub
        不在直接 = 40
        不在交付 = 41
        不在受理 = 42
        不在返票 = 43
        不在振込 = 44

        管理修正 = FormKind.管理 * 10
        管理登録 = FormKind.管理 * 10 + 1
        管理上流 = FormKind.管理 * 10 + 2
        管理サーバー = FormKind.管理 * 10 + 3
    End Enum

    '投票受付メニューの集ーーーーーーーーーーーーーーーーーーーーーーーーーーーーーーーーーーーーーー
    Public Shared Function IsAccept(ByVal intIndex As Integer) As Boolean
        ' Integer division drops the last two digits: 512 \ 100 = 5, which is 帳票, so the result is
        ' True. Indexes below 100 give 0 and return False.
        Select Case intIndex \ 100
            Case FormKind.期日前, FormKind.当日, FormKind.返戻, FormKind.不在, FormKind.帳票
                Return True
            Case Else
                Return False
        End Select
    End Function

    '管理設定メニューの集ーーーーーーーーーーーーーーーーーーーーーーーーーーーーーーーーーーーーー
    Public Shared Function IsMaintenance(ByVal intIndex As Integer) As Boolean
        ' Only hundreds digits 6 and 7 count here; group 5 (帳票) is counted by IsAccept.
        Select Case intIndex \ 100
            Case FormKind.管理, FormKind.設定
                Return True
            Case Else
                Return False
        End Select
    End Function

    Public Shared Function IsPrint(ByVal intIndex As Integer) As Boolean
        Select Case intIndex \ 100
            Case FormKind.帳票
                Return True
            Case Else
                Return False
        End Select
    End Function

    Public Shared Function Is期日前(ByVal intIndex As Integer) As Boolean
        Return intIndex \ 100 = FormKind.期日前
    End Function

    Public Shared Function Is当日(ByVal intIndex As Integer) As Boolean
        Return intIndex \ 100 = FormKind.当日
    End Function

    Public Shared Function Is返戻(ByVal intIndex As Integer) As Boolean
        Return intIndex \ 100 = FormKind.返戻
    End Function

    Public Shared Function Is不在(ByVal intIndex As Integer) As Boolean
        Return intIndex \ 100 = FormKind.不在
    End Function

    Public Shared Function Is不在交付(ByVal intIndex As Integer) As Boolean
        ' Dividing by 10 keeps the hundreds and tens digits, so 415 \ 10 = 41 matches 不在交付.
        Return intIndex \ 10 = FormKindSub.不在交付
    End Function

    Public Shared Function Is不在受理(ByVal intIndex As Integer) As Boolean
        Return intIndex \ 10 = FormKindSub.不在受理
    End Function

    Public Shared Function Is不在受理船員(ByVal intIndex As Integer) As Boolean
        Return intIndex = FormIndex.不在受理_船員指定 Or _
               intIndex = FormIndex.不在受理_船員洋上
    End Function

    Public Shared Function Is不在受理交付不要(ByVal intIndex As Integer) As Boolean
        Return intIndex = FormIndex.不在受理_船員指定 Or _
               intIndex = FormIndex.不在受理_船員洋上 Or _
               intIndex = FormIndex.不在受理_南極
    End Function

    Public Shared Function Is不在返票以外(ByVal intIndex As Integer) As Boolean
        ' The whole index is compared with 430, so only exactly 430 is excluded; 431 still returns
        ' True.
        Return (intIndex \ 100 = FormKind.不在) And (intIndex <> FormKindSub.不在返票 * 10)
    End Function

    'Dialog別
    '投票受付一覧（期日前、当日）---------------------------------------------

    Public Shared Function Is投票受付(ByVal intIndex As Integer) As Boolean
        Return intIndex = FormIndex.期日前_投票 Or intIndex = FormIndex.当日_投票
    End Function

    Public Shared Function Is入場券再発行(ByVal intIndex As Integer) As Boolean
        Return intIndex = FormIndex.期日前_入場 Or intIndex = FormIndex.当日_入場
    End Function

    '投票状態変更集ーーーーーーーーーーーーーーーーーーーーーーーーーーーーーーーーーーーーーー
    Public Shared Function Is期日前投票状態変更(ByVal intIndex As Integer) As Boolean
        ' Matches every 期日前 index except 代理 and 投票状況.
        Return (intIndex \ 100 = FormKind.期日前) And (intIndex <> FormIndex.期日前_代理) And (intIndex <> FormIndex.期日前_投票状況)
    End Function

    Public Shared Function Is当日投票状態変更(ByVal intIndex As Integer) As Boolean
        Return (intIndex \ 100 = FormKind.当日) And (intIndex <> FormIndex.当日_代理)
    End Function

    Public Shared Function Is期日前投票実施(ByVal intIndex As Integer) As Boolean
        ' And binds tighter than Or, so the flag only gates the 入場 case, and 期日前_投票 is True
        ' whatever the flag. Neither operator short-circuits, so the flag is read on every call.
        Return intIndex = FormIndex.期日前_投票 Or intIndex = FormIndex.期日前_入場 And AppGlobal.System.AcceptReissueAndVote
    End Function

    '当日投票状態変更集ーーーーーーーーーーーーーーーーーーーーーーーーーーーーーーーーーーーーー
    Public Shared Function Is当日投票実施(ByVal intIndex As Integer) As Boolean
        ' The precedence works as in Is期日前投票実施: the flag gates only 当日_入場.
        Return intIndex = FormIndex.当日_投票 Or intIndex = FormIndex.当日_入場 And AppGlobal.System.AcceptReissueAndVote
    End Function

    '代理投票登録ーーーーーーーーーーーーーーーーーーーーーーーーーーーーーーーーーーーーーーーーー
    Public Shared Function Is代理投票登録(ByVal intIndex As Integer) As Boolean
        Return intIndex = FormIndex.期日前_代理 Or intIndex = FormIndex.当日_代理
    End Function

End Class
