Option Explicit On


#Region "enumeration"

''' <summary>
''' The Byte base limits members to 0 to 255. An unset variable of this type holds 0, which is 住基.
''' </summary>
Public Enum ChangeCodeID As Byte '200054
    住基 = 0
    一般選挙 = 1
    農業委員会 = 11
    海区 = 21
    財産区 = 31
    土地改良区 = 41
    国民投票 = 91
End Enum

'Enum ChangeCodeKind00
Public Enum ChangeCodeKind00
    ''' <summary>
    ''' NONE is 0, so an unset variable of this type reads as NONE. No listed code uses 0.
    ''' </summary>
    NONE = 0
    '[Num]
    '11   ChangeCodeKind00.国外転出 File:ShikibetsuGentei.aspx
    '12   ChangeCodeKind00.県外転出 File:ShikibetsuGentei.aspx
    '13   ChangeCodeKind00.県内転出 File:ShikibetsuGentei.aspx
    '14   ChangeCodeKind00.転出取消 File:TenshutsuTorikeshi.aspx  File: ShikibetsuGentei.aspx
    '41   ChangeCodeKind00.死亡 File:ShikibetsuGentei.aspx
    '42   ChangeCodeKind00.国籍喪失 File:ShikibetsuGentei.aspx
    '43   ChangeCodeKind00.失踪宣告 File:ShikibetsuGentei.aspx
    '51   ChangeCodeKind00.職権消除 File:ShikibetsuGentei.aspx
    '52   ChangeCodeKind00.職権回復 File:ShikibetsuGentei.aspx
    国外転出 = 11
    県外転出 = 12
    県内転出 = 13
    転出取消 = 14

    死亡 = 41
    国籍喪失 = 42
    失踪宣告 = 43

    職権消除 = 51
    職権回復 = 52
End Enum

'Enum ChangeCodeKind01
Public Enum ChangeCodeKind01
    ''' <summary>
    ''' No number in this list repeats one in ChangeCodeKind00 other than NONE.
    ''' </summary>
    NONE = 0
    '[Num]
    '21   ChangeCodeKind01.十一条 File:菜単処理/基本台帳管理/異動区分入力.aspx
    '31   ChangeCodeKind01.誤載 File:菜単処理/基本台帳管理/異動区分入力.aspx
    '32   ChangeCodeKind01.新住所地 File:菜単処理/基本台帳管理/異動区分入力.aspx
    '33   ChangeCodeKind01.四ヶ月抹消 File:菜単処理/基本台帳管理/異動区分入力.aspx
    '34   ChangeCodeKind01.補正登録 File:菜単処理/基本台帳管理/異動区分入力.aspx
    '61   ChangeCodeKind01.在外移転 File:菜単処理/基本台帳管理/在外移転登録票兼在外進達表.aspx
    十一条 = 21
    誤載 = 31
    新住所地 = 32
    四ヶ月抹消 = 33
    補正登録 = 34

    在外移転 = 61
End Enum

'Enum AcceptKanaTextKind
Public Enum AcceptKanaTextKind
    ''' <summary>
    ''' KANAHALF is 0, so an unset variable of this type means KANAHALF.
    ''' </summary>
    KANAHALF = 0
    HIRAGANA = 1
End Enum

'Enum AcceptExecuteDayKind
Public Enum AcceptExecuteDayKind
    '年号形式
    NONE = 0
    ''' <summary>
    ''' NONE is 0, so an unset variable of this type means NONE.
    ''' </summary>
    GG = 1000
    JP = 2000
End Enum


'Enum AcceptClearKind
Public Enum AcceptClearKind
    ''' <summary>
    ''' NONE is 0 and is the value of an unset variable of this type.
    ''' </summary>
    NONE = 0
    KANA = 1
    BIRTHDAY = 2
End Enum

'Enum AcceptOverseaKind
Public Enum AcceptOverseaKind
    不可 = 0
    国政 = 1
    国審 = 2
    国政国審 = 3
End Enum

'Enum BarcodeItemKind
Public Enum BarcodeItemKind
    'Num
    NONE = Integer.MinValue

    '0    BarcodeItemKind.投票区コード  File:帳票作成/帳票出力.aspx
    '1    BarcodeItemKind.簿冊番号  File:帳票作成/帳票出力.aspx
    '2    BarcodeItemKind.頁 File:帳票作成/帳票出力.aspx
    '3    BarcodeItemKind.行 File:帳票作成/帳票出力.aspx
    '4    BarcodeItemKind.性別コード  File:菜単処理/基本台帳管理/追加登録.aspx
    '5    BarcodeItemKind.執行日
    '    File:帳票作成/帳票出力.aspx
    '    File:菜単処理/基本台帳管理/追加登録.aspx
    '    File:菜単処理/投票処理/はがき処理.aspx
    '6    BarcodeItemKind.個人番号  File:帳票作成/帳票出力.aspx
    '7    BarcodeItemKind.名簿区分  File: 3.基本台帳処理/登録/期間用
    '8    BarcodeItemKind.執行日西暦
    '    File:帳票作成/帳票出力.aspx
    '    File:菜単処理/基本台帳管理/追加登録.aspx
    '9    BarcodeItemKind.執行日和暦
    '    File:帳票作成/帳票出力.aspx
    '    File:菜単処理/基本台帳管理/追加登録.aspx
    '255  BarcodeItemKind.IRREGULAR  File:帳票作成/帳票出力.aspx

    投票区コード = 0
    簿冊番号 = 1
    頁番号 = 2
    行番号 = 3
    性別コード = 4
    執行日ID = 5
    個人番号 = 6
    名簿区分 = 7
    執行日西暦 = 8
    執行日和暦 = 9

    ''' <summary>
    ''' 255 lies outside the 0 to 9 item range and is the largest value that fits a Byte.
    ''' </summary>
    IRREGULAR = 255
End Enum
#End Region  'Enum ================================================================================
