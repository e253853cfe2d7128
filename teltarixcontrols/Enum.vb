'----------------------------------------------------------------------------------------------------
'機能      :端末モード
'..........Server   = サーバー設定に従う
'..........Specific = 特定の設定にて動作
'           
'補足      :
'          
'           
'作成      :2011/10/26
'ＣＳ改修  :2014/02/24
'変更      :2021/07/29
'          :  単体名簿対応
'          
'----------------------------------------------------------------------------------------------------
Public Enum TerminalModeKind
    ''' <summary>
    ''' Declared without values, so SERVER is 0 and SPECIFIC is 1. A variable of this type that is
    ''' never assigned holds 0 and therefore reads as SERVER.
    ''' </summary>
    SERVER
    SPECIFIC
End Enum
'----------------------------------------------------------------------------------------------------
'機能      :システム名称種類
'..........COMPUTER    コンピューター名
'..........LOGONUSER   ログオンしているユーザー名
'..........LOGONDOMAIN ログオンしているドメイン名
'..........SYSTEMID    システムID
'           
'補足      :
'          
'           
'作成      :2011/05/18
'          
'変更      :
'          
'           
'-------------------------------------------------------------------------------
Public Enum SystemNameKindKind
    ''' <summary>
    ''' Members take implicit values 0 to 3 in declaration order (COMPUTER 0, LOGONUSER 1,
    ''' LOGONDOMAIN 2, SYSTEMID 3), so reordering them changes any value already stored or compared
    ''' as a number.
    ''' </summary>
    COMPUTER
    LOGONUSER
    LOGONDOMAIN
    SYSTEMID
End Enum
'----------------------------------------------------------------------------------------------------
'機能      :システムデータ種類
'..........一般           = 0
'..........農業委員会     = 2
'..........海区           = 3
'..........財産区         = 4
'..........土地改良区     = 5
'..........署名簿         = 8
'                  
'補足      :
'          
'           
'作成      :2011/01/14 13:12 auto
'          
'変更      :
'          
'           
'2012/04/25 設計と集計の二重管理の解消
'----------------------------------------------------------------------------------------------------
Public Enum SystemDataKind
    一般 = 0
    農業委員会 = 2
    海区 = 3
    財産区 = 4
    土地改良区 = 5
    署名簿 = 8
End Enum
'----------------------------------------------------------------------------------------------------
'機能      :利用者ＩＤ種類
'..........ABSENCEUSE
'..........ALWAYS
'           
'補足      :
'          
'           
'作成      :2011/06/27
'          
'変更      :
'          
'           
'-------------------------------------------------------------------------------
Public Enum UseIDKind
    ''' <summary>
    ''' NONE is -1, which keeps it outside the 0 and 1 used by ABSENCEUSE and ALWAYS. An unassigned
    ''' variable still defaults to 0, which is ABSENCEUSE, not NONE.
    ''' </summary>
    NONE = -1
    ABSENCEUSE = 0
    ALWAYS = 1
End Enum
'----------------------------------------------------------------------------------------------------
'機能      :警告方法種類
'補足      :
'作成      :2011/09/09
'変更      :
'----------------------------------------------------------------------------------------------------
Public Enum SoundKind
    ''' <summary>
    ''' Values fall into bands: 0 for no sound, 1 for the console beep, 10 to 14 for the SYSTEM_
    ''' sounds and 255 for a custom sound. Numbers 2 to 9 and 15 to 254 are unused.
    ''' </summary>
    NONE = 0
    CONSOLE_BEEP = 1
    SYSTEM_BEEP = 10
    SYSTEM_EXCLAMATION = 11
    SYSTEM_ASTERISK = 12
    SYSTEM_HAND = 13
    SYSTEM_QUESTION = 14
    CUSTOM = 255
End Enum
'----------------------------------------------------------------------------------------------------
'機能      :データベース種類
'..........MSSQL        = 0
'..........MdbJet   = 1
'           
'補足      :
'          
'           
'作成      :2011/11/11
'          
'変更      :
'          
'           
'-------------------------------------------------------------------------------
Public Enum DatabaseKind
    ''' <summary>
    ''' None uses Integer.MinValue so it cannot collide with a real kind. SqlServer is set to 0 and
    ''' the following members count on from it, giving MdbJet 1 and MdbJetDouble 2. An unassigned
    ''' DatabaseKind variable therefore holds 0, that is SqlServer, rather than None.
    ''' </summary>
    None = Integer.MinValue
    SqlServer = 0
    MdbJet
    MdbJetDouble
End Enum
'----------------------------------------------------------------------------------------------------
'機能      :不在者選挙人証交付欄
'..........NONE         = なし
'..........ONE_BY_ONE   = １人ずつ
'..........REPRESENT    = 代表一括
'           
'補足      :
'          
'           
'作成      :2011/11/02
'          
'変更      :
'          
'           
'-------------------------------------------------------------------------------
Public Enum OathLabelKind
    ''' <summary>
    ''' Implicit values are NONE 0, ONE_BY_ONE 1 and REPRESENT 2. Inserting a member before
    ''' REPRESENT would shift its number.
    ''' </summary>
    NONE
    ONE_BY_ONE
    REPRESENT
End Enum
'----------------------------------------------------------------------------------------------------
'機能      :投票率表示種類
'..........NONE = 0
'..........INDIVIDUAL
'..........EXCLUSION
'           
'補足      :
'          
'           
'作成      :2011/12/01
'          
'変更      :
'          
'           
'-------------------------------------------------------------------------------
Public Enum RateShowKind
    ''' <summary>
    ''' Implicit values are NONE 0, INDIVIDUAL 1 and EXCLUSION 2, so the default value of a field of
    ''' this type is NONE.
    ''' </summary>
    NONE
    INDIVIDUAL
    EXCLUSION
End Enum
'----------------------------------------------------------------------------------------------------
'機能      :利用者アカウント利用可能機能種類
'..........ALL    = 0
'..........検索   = 1
'..........受付   = 2
'..........取消   = 3
'           
'補足      :
'          
'           
'作成      :2011/12/09
'          
'変更      :
'          
'           
'-------------------------------------------------------------------------------
Public Enum UserAccountFunction
    ''' <summary>
    ''' ALL is written in brackets, which VB accepts for any identifier, and it takes the implicit
    ''' value 0. The other three members are assigned 1 to 3 explicitly, so they keep their numbers
    ''' even if ALL is moved.
    ''' </summary>
    [ALL]
    検索 = 1
    受付 = 2
    取消 = 3
End Enum
'----------------------------------------------------------------------------------------------------
'機能      :メッセージ種別（ボタン種類）
'..........NONE              = なし
'..........BOX_OK            = メッセージボックス：ＯＫボタンのみ
'..........BOX_YESNO_Y       = メッセージボックス：はい・いいえボタン（「はい」デフォルト）
'..........BOX_YESNO_N       = メッセージボックス：はい・いいえボタン（「いいえ」デフォルト）
'..........STATUSBAR         = ステータスバー表示
'           
'補足      :
'          
'           
'作成      :2011/10/19
'          
'変更      :
'          
'           
'-------------------------------------------------------------------------------
Public Enum MessageShowKind As Byte
    ''' <summary>
    ''' The enum is stored as a Byte, so every member must lie between 0 and 255. NONE to
    ''' BOX_YESNO_N take the implicit values 0 to 3.
    ''' </summary>
    NONE
    BOX_OK
    BOX_YESNO_Y
    BOX_YESNO_N
    ''' <summary>
    ''' STATUSBAR is pinned to 10, apart from the message-box kinds 0 to 3, so values 4 to 9 are
    ''' unused.
    ''' </summary>
    STATUSBAR = 10
End Enum
'----------------------------------------------------------------------------------------------------
'機能      :メッセージＩＤ
'..........
'..........
'           
'補足      :
'          
'           
'作成      :2011/10/27
'          
'変更      :
'          
'           
'2012/07/10 当日登録 選挙情報 入力 条件指定追加
'----------------------------------------------------------------------------------------------------
Public Enum MessageID As Short
    '（レインボーメッセージ）
    '分類１．人情報に関すること
    PERSONINFメモ = 0
    ''' <summary>
    ''' The base type is Short, so IDs must stay within -32768 to 32767. Every ID is assigned
    ''' explicitly, and the thousands digit groups them by area: below 1000 PERSONINF, the 1000s
    ''' SEARCH, the 2000s ACCEPT, the 3000s PRINT and the 4000s OTHER. The 分類 heading numbers
    ''' restart within each area.
    ''' </summary>
    PERSONINF受付済 = 10
    PERSONINF新住所地未登録 = 11
    PERSONINF再転入回復日あり = 12
    '分類２．書類呈示に関すること
    PERSONINF書類呈示引続居住証明 = 50
    PERSONINF書類呈示船員南極 = 51
    PERSONINF書類呈示船員南極不在一括 = 52
    '分類３．属性に関すること
    PERSONINF属性不一致交付 = 100
    PERSONINF属性不一致受理一般 = 101
    PERSONINF属性不一致受理船員 = 102
    PERSONINF属性不一致受理南極 = 103
    '分類４．検索に関すること
    SEARCHINF条件未設定 = 1000
    SEARCHINF再検索未設定 = 1001
    SEARCHINF日付不正 = 1002
    SEARCHINF検索不可画面属性 = 1003
    SEARCHINF検索不可画面バーコード = 1004
    SEARCHINF世帯検索不能 = 1005
    SEARCHINF世帯検索対象未表示 = 1006
    SEARCHINF名簿番号入力不正 = 1007
    SEARCHINF名簿番号入力抜け = 1008
    SEARCHINF入力不可項目入力済み = 1009
    '分類５．検索結果に関すること
    SEARCHINF抽出件数過多 = 1050
    SEARCHINF抽出なし = 1051
    'ADD 2012/07/10 当日投票 不在者も取得　ここから↓
    SEARCHINF抽出なしバーコード = 1052
    SEARCHINF抽出なし単身世帯 = 1053
    'ADD 2012/07/10 当日投票 不在者も取得　ここまで↑
    SEARCHINF受付可能選挙なし = 1100
    SEARCHINF受付可能選挙なし交付 = 1101
    SEARCHINF受付可能選挙なし受理 = 1102
    SEARCHINF受付可能選挙なし受理南極 = 1103
    SEARCHINF受付可能選挙なし受理船員 = 1104
    SEARCHINF受付可能選挙なし返票 = 1105
    SEARCHINF受付場所受付不可開票区 = 1110
    SEARCHINF端末受付不可管轄区 = 1120
    SEARCHINF端末受付不可エリア = 1130
    ''' <summary>
    ''' The 期日前 and 不在者 cases each come as an INF and a QUS member on consecutive numbers: 1150 and
    ''' 1151, then 1152 and 1153.
    ''' </summary>
    SEARCHINF期日前対象者 = 1150
    SEARCHQUS期日前対象者 = 1151
    SEARCHINF不在者対象者 = 1152
    SEARCHQUS不在者対象者 = 1153
    '分類６．検索条件に関すること
    SEARCHINFコード桁数不正 = 1200
    '分類１．受付完了に関すること
    ACCEPTINF受付完了期日前 = 2000
    ACCEPTINF受付完了期日前返票 = 2001
    ACCEPTINF受付完了当日 = 2002
    ACCEPTINF受付完了当日返票 = 2003
    ACCEPTINF受付完了不在直接 = 2004
    ACCEPTINF受付完了交付 = 2005
    ACCEPTINF受付完了一括交付 = 2006
    ACCEPTINF受付完了受理 = 2007
    ACCEPTINF受付完了一括受理 = 2008
    ACCEPTINF受付完了不在返票 = 2009
    ACCEPTINF受付完了返戻 = 2010
    ACCEPTINF受付完了代理 = 2011
    ACCEPTINF受付完了代理更新 = 2012
    ''' <summary>
    ''' The 受付完了 IDs run from 2000 to 2013 and the 取消完了 IDs continue directly at 2014 to 2019. No
    ''' free number sits between the two groups, so a new 受付完了 member needs a number outside 2000 to
    ''' 2019.
    ''' </summary>
    ACCEPTINF受付完了再発行 = 2013
    '分類２．取消完了に関すること
    ACCEPTINF取消完了 = 2014
    ACCEPTINF取消完了再発行 = 2015
    ACCEPTINF取消完了返戻 = 2016
    ACCEPTINF取消完了交付 = 2017
    ACCEPTINF取消完了受理 = 2018
    ACCEPTINF取消完了返票 = 2019
    '分類３．受付確認（クエスチョン）に関すること
    ACCEPTQUS受付実施 = 2050
    ACCEPTQUS受付実施一括交付 = 2051
    ACCEPTQUS受付実施一括受理 = 2052
    ACCEPTQUS受付実施返戻世帯 = 2053
    ACCEPTQUS拒否実施 = 2054
    ACCEPTQUS拒否実施代理 = 2055
    '分類４．取消実施に関すること
    ACCEPTQUS取消実施 = 2056
    ACCEPTQUS取消実施再発行 = 2057
    ACCEPTQUS取消実施返戻 = 2058
    ''' <summary>
    ''' 2059 is skipped, and no member uses that number.
    ''' </summary>
    ACCEPTQUS取消実施返戻世帯 = 2060
    ACCEPTQUS取消実施交付 = 2061
    ACCEPTQUS取消実施受理 = 2062
    ACCEPTQUS取消実施返票 = 2063
    ''' <summary>
    ''' From 2100 to 2108 the IDs largely alternate INF and QUS members for the same 不在 or 期日前 case,
    ''' for example ACCEPTINF不在対象者 2100 and ACCEPTQUS不在対象者 2101.
    ''' </summary>
    ACCEPTINF不在対象者 = 2100
    ACCEPTQUS不在対象者 = 2101
    ACCEPTINF不在対象選挙 = 2102
    ACCEPTQUS不在対象選挙 = 2103
    ACCEPTQUS不在対象期日前実施 = 2104
    ACCEPTINF期日前対象者 = 2105
    ACCEPTQUS期日前対象者 = 2106
    ACCEPTINF期日前対象選挙 = 2107
    ACCEPTQUS期日前対象選挙 = 2108
    ACCEPTQUS期日前対象不在実施 = 2109
    ACCEPTINF再発行不可 = 2150
    ACCEPTINF再発行不可処理日 = 2151
    ACCEPTQUS期日前再発行のみ = 2152
    ACCEPTINF期日前再発行のみ = 2153
    ACCEPTQUS当日再発行のみ = 2154
    ACCEPTINF当日再発行のみ = 2155
    ACCEPTQUS本日外受付 = 2200
    ACCEPTINF本日外受付当日 = 2201
    ACCEPTQUS立会人未設定受付 = 2202
    ''' <summary>
    ''' 2203 has no member, so the numbering jumps from 2202 to 2204.
    ''' </summary>
    ACCEPTQUS代理補助者登録 = 2204
    '分類９．入力に関すること
    ACCEPTINF選挙未選択 = 2250
    ACCEPTINF不可選挙選択 = 2251
    ACCEPTINF不可選挙選択取消 = 2252
    ACCEPTINF受付日未指定 = 2253
    ACCEPTINF日付入力不正 = 2254
    ACCEPTINF項目未入力 = 2255
    ACCEPTINF項目未指定 = 2256
    ACCEPTINF項目未選択 = 2257
    '分類１０．地区による受付制限に関すること
    ACCEPTINF期日前不可端末 = 2300
    ACCEPTINF期日前拒否不可端末 = 2301
    ACCEPTINF当日不可端末 = 2302
    ACCEPTINF当日拒否不可端末 = 2303
    ACCEPTINF当日不可選挙選択 = 2304
    '分類１１．拒否に関すること
    ACCEPTINF拒否不可画面 = 2350
    '分類１２．代理に関すること
    ACCEPTINF代理登録不可画面 = 2400
    ACCEPTINF代理投票未実行 = 2401
    ACCEPTINF代理投票済未選択 = 2402
    ACCEPTINF代理済投票以外選択 = 2403
    '分類１３．返戻に関すること
    ACCEPTINF返戻理由変更不可 = 2450
    ACCEPTINF返戻日変更不可 = 2451
    '分類１４．その他に関すること
    ACCEPTINF世帯一括件数過多 = 2500
    ACCEPTINF世帯一括該当なし = 2501
    ACCEPTINF送付先内容確認 = 2550
    ACCEPTINF送付先内容確認未入力 = 2551
    '分類１５．取消に関すること
    ACCEPTINF取消不可画面 = 2600
    ACCEPTINF取消投票未実行 = 2601
    ACCEPTINF取消返戻未実行 = 2602
    ACCEPTINF取消返戻未実行世帯 = 2603
    ACCEPTINF取消返戻再発行済世帯 = 2604
    ACCEPTINF取消交付以外 = 2605
    ACCEPTINF取消受理以外 = 2606
    ACCEPTINF取消返票以外 = 2607
    ACCEPTINF取消当日以外 = 2608
    '分類１．ラベル印刷に関すること
    PRINTQUSラベル実行バーコード = 3000
    PRINTQUSラベル実行宛名施設 = 3001
    PRINTQUSラベル実行宛名個人 = 3002
    PRINTQUSラベル実行宛名送付先 = 3003
    PRINTQUSラベル実行宛名異動先 = 3004
    '分類２．入場券印刷に関すること
    PRINTQUS実行入場券 = 3050
    '分類３．その他印刷に関すること
    PRINTQUS転用登録再発行日処理日 = 3101
    ''' <summary>
    ''' The IDs under this heading start at 3101, and 3100 has no member.
    ''' </summary>
    PRINTQUS転用登録再発行日返戻日 = 3102
    '分類５．不可情報に関すること
    PRINTINFラベル実行不可画面 = 3200
    '分類９．入力に関すること
    PRINTINF宛名施設該当なし = 3251
    PRINTINF宛名送付先情報なし = 3252
    PRINTINFバーコード対象未指定 = 3253
    PRINTINF宣誓書対象未指定 = 3254
    PRINTINF不在対象未指定 = 3255
    PRINTINF項目未指定 = 3256
    '分類１０．該当なしに関すること
    PRINTINF返戻受付なし = 3300
    PRINTINF再発行受付なし = 3301
    '分類８．画面制御に関すること
    OTHERQUS画面消去確認F3 = 4000
    ''' <summary>
    ''' The F3 and F4 screen-clear confirmations are 4000 and 4001, but the ESC one is 4007, after
    ''' 4005 and 4006. Code cannot treat the screen-clear confirmations as one contiguous range.
    ''' </summary>
    OTHERQUS画面消去確認F4 = 4001
    'ADD 2011/11/26 編集破棄 後続処理追加 ここから↓
    OTHERQUS編集破棄 = 4002
    OTHERQUS編集破棄施設選択実施 = 4003
    OTHERQUS編集破棄画面終了 = 4004
    'ADD 2011/11/26 編集破棄 後続処理追加 ここまで↑
    OTHERINFバーコード読取受付 = 4005
    OTHERQUSバーコード検索による破棄確認 = 4006
    'ADD 2012/08/31 受付画面からの終了処理 ダイアログ追加 ここから↓
    OTHERQUS画面消去確認ESC = 4007
    'ADD 2012/08/31 受付画面からの終了処理 ダイアログ追加 ここまで↑
    OTHERQUS選挙人指定追加 = 4050
    OTHERQUS選挙人指定解除 = 4051
    OTHERINF選挙人交付済なし = 4052
    '分類９．当日投票数に関すること
    OTHERQUS当日投票数更新確認 = 4100
    OTHERQUS当日投票数更新完了 = 4101
    OTHERINF当日投票数システム日付不正 = 4102
    OTHERINF当日投票数該当情報なし = 4103
    '分類１０．世帯情報に関すること
    OTHERINF世帯情報使用不可端末 = 4150
    OTHERINF施設番号不正 = 4151
    OTHERINF施設番号未登録 = 4152
    OTHERINF選挙人指定重複 = 4153
    '分類１１．入力に関すること
    OTHERINF項目未入力 = 4200
    OTHERINF項目未選択 = 4201
    OTHERINF項目入力値不正 = 4202
    OTHERINF項目選択不能 = 4203
End Enum
'----------------------------------------------------------------------------------------------------
'機能      :メッセージ種別（画面種類）
'..........期日前・投票受付補正録
'..........当日・投票受付補正
'..........交付・返戻受付
'..........設計・メニュー
'           
'補足      :
'          
'           
'作成      :2011/10/27
'          
'変更      :2012/07/06 当日カスタムメッセージに「受理」受付の設定を追加
'          
'           
'-------------------------------------------------------------------------------
Public Enum MessageTypeCustomKind As Byte
    ''' <summary>
    ''' Stored as a Byte. GENERAL is 0, and CUSTOM_期日前 to CUSTOM_不在 take 1 to 4. An unassigned field
    ''' therefore reads as GENERAL.
    ''' </summary>
    GENERAL
    CUSTOM_期日前
    CUSTOM_当日
    CUSTOM_返戻
    CUSTOM_不在
End Enum
'----------------------------------------------------------------------------------------------------
'機能      :メッセージアイコン種別（ボタン種類）
'..........なし                      = NONE
'補足      :
'作成      :2011/11/04
'変更      :2011/10/29
'----------------------------------------------------------------------------------------------------
Public Enum MessageIconKind As Byte
    ''' <summary>
    ''' NONE to SYS_QUESTION take 0 to 4 in order. CUSTOM is pinned to 255, the largest value the
    ''' Byte base type can hold, so it stays apart from any members inserted after SYS_QUESTION.
    ''' </summary>
    NONE
    SYS_INFORMATION
    SYS_WARNING
    SYS_ERROR
    SYS_QUESTION
    CUSTOM = 255
End Enum
'----------------------------------------------------------------------------------------------------
'機能      :自動保存設定種別
'..........ALWAYS = 常に確認する。
'..........NEVER  = 確認しない。
'..........FORCE  = 強制保存する。
'           
'補足      :
'          
'           
'作成      :2011/10/27
'          
'変更      :
'          
'           
'-------------------------------------------------------------------------------
Public Enum CheckSettingKind
    ''' <summary>
    ''' Implicit values are ALWAYS 0, NEVER 1 and FORCE 2, so an unassigned setting reads as ALWAYS.
    ''' </summary>
    ALWAYS
    NEVER
    FORCE
End Enum
'----------------------------------------------------------------------------------------------------
'機能      :画面受付状態を表す
'..........UNINITIALIZE    = 未初期化
'..........NODATA          = 対象データなし
'..........DATA            = 対象データあり
'..........INITIALIZE_ERROR = 初期化失敗
'           
'補足      :
'          
'           
'作成      :2011/11/07
'          
'変更      :
'          
'           
'-------------------------------------------------------------------------------
Public Enum FormAcceptStateKind
    ''' <summary>
    ''' Implicit values run from 0 to 3 in the order listed. UNINITIALIZE is 0, so it is what an
    ''' unassigned state field holds.
    ''' </summary>
    UNINITIALIZE
    NODATA
    DATA
    INITIALIZE_ERROR
End Enum
'----------------------------------------------------------------------------------------------------
'機能      :定数：フォーム種別
'補足      :
'作成      :2011/10/31
'変更      :2012/01/11 個別 不在者国外選挙人一覧 追加
'           
'-------------------------------------------------------------------------------
Public Enum FormIndex
    期日前_投票 = 100
    期日前_代理 = 101
    期日前_入場 = 102
    期日前_返票 = 103
    期日前_投票状況 = 104

    当日_投票 = 200
    当日_代理 = 201
    当日_入場 = 202
    当日_返票 = 203
    当日_前日補正 = 204
    '当日受付画面（Accept.aspx）の受付日変更判定で参照する種別
    当日_追加 = 205
    当日_転入 = 206
    当日_有権_市内 = 207
    仮登録 = 210
    仮登録_一括 = 211
    仮登録_一括_当日 = 212
    仮登録_18_仮齢確認 = 213
    仮登録_追加情報 = 214

    返戻_個人 = 300
    返戻_世帯 = 301

    不在_投票所 = 400
    不在交付_滞在 = 410
    不在交付_施設 = 411
    不在交付_一括 = 412
    不在交付_郵便 = 413
    '追加 2011/12/28 船員船舶指定 --------------------------------------ｽﾀｰﾄ
    不在交付_船員船舶名簿 = 414
    不在交付_船員船舶指定 = 415
    '追加 2011/12/28 船員船舶指定 --------------------------------------ｴﾝﾄﾞ
    '追加 2012/01/11 国外選挙人 ----------------------------------------ｽﾀｰﾄ
    不在交付_国外 = 416
    '追加 2012/01/11 国外選挙人 ----------------------------------------ｴﾝﾄﾞ

    不在受理_一般 = 420
    不在受理_一括 = 421
    '追加 2012/04/04 不在受理_洋上在住者 ----------------------------------ｽﾀｰﾄへ
    不在受理_船員指定 = 422
    '追加 2012/04/04 不在受理_洋上在住者 ----------------------------------ｴﾝﾄﾞへ
    不在受理_船員洋上 = 423
    '追加 2012/04/04 不在受理_南極在住者 ----------------------------------ｽﾀｰﾄへ
    不在受理_南極 = 424
    '追加 2012/04/04 不在受理_南極在住者 ----------------------------------ｴﾝﾄﾞへ

    不在_返票 = 430
    不在_実施施設 = 440

    帳票_メニュー = 500

    修正_投票情報 = 600
    修正_個人情報 = 601
    修正_二重一括 = 602
    修正_４抹一括 = 603

    登録_選挙 = 610
    登録_管轄区 = 611
    登録_多目的 = 612
    '******************************
    '  手動名簿登録
    '******************************
    登録_施設 = 613

    連携_名簿取込 = 620
    連携_異動取込 = 621
    連携_ホスト転送 = 622
    連携_当日分割 = 623
    連携_当日取込 = 624

    管理_バックアップ = 630
    管理_リストア = 631
    管理_初期化 = 632
    管理_汎用入替 = 633

    設計_バーコード = 700
    設計_ラベル = 701
    設計_メッセージ = 702
    設計_受付制御 = 703
    設計_アカウント = 704
    設計_動作区分 = 705
    設計_詳細 = 706
    設計_端末 = 707
End Enum

'----------------------------------------------------------------------------------------------------
'機能      :異動コード種類
'              
'補足      :
'          
'作成      :2010/04/08
'          
'変更      :
'
'-------------------------------------------------------------------------------
Public Enum ChangeCodeKind91
    ''' <summary>
    ''' The members other than NONE carry explicit codes (21, 31, 32, 34) rather than a running
    ''' sequence. A stored code matches a member name only when it is one of these numbers; any
    ''' other Integer still casts to this type but matches no name.
    ''' </summary>
    NONE = 0
    四条 = 21
    誤載 = 31
    他市登録 = 32
    補正登録 = 34
End Enum
'----------------------------------------------------------------------------------------------------
'機能      :選挙の種類
'              
'補足      :
'          
'作成      :2010/03/04
'          
'変更      :
'          
'          
'-------------------------------------------------------------------------------
Public Enum ElectionWorkKind
    ''' <summary>
    ''' NONE is Integer.MinValue and the work kinds are 1 to 3. The value 0, which an unassigned
    ''' field holds, therefore matches no member.
    ''' </summary>
    NONE = Integer.MinValue
    国政 = 1
    県政 = 2
    市政 = 3
End Enum

'----------------------------------------------------------------------------------------------------
'機能      :元号種類
'補足      :
'作成      :2011/07/14
'変更      :
'-------------------------------------------------------------------------------
Public Enum EraNameTextKind
    ''' <summary>
    ''' Values are grouped by tens: NORMAL 0 and ONE_CHAR 1, then UPPER 10 and LOWER 11 (implicitly
    ''' one more than UPPER), then NUMBER 20.
    ''' </summary>
    NORMAL = 0
    ONE_CHAR
    UPPER = 10
    LOWER
    NUMBER = 20
End Enum
'----------------------------------------------------------------------------------------------------
'機能      :エラー発生アクション種別
'補足      :
'作成      :2011/07/14
'変更      :
'----------------------------------------------------------------------------------------------------
Public Enum ErrorActionKind
    ''' <summary>
    ''' Implicit values are COMMON 0, DB_CONNECT 1, DB_SELECT 2, DB_UPDATE 3 and EXECUTE 4.
    ''' </summary>
    COMMON = 0
    DB_CONNECT
    DB_SELECT
    DB_UPDATE
    EXECUTE
End Enum
'----------------------------------------------------------------------------------------------------
'機能      :エラー発生部署種別
'補足      :
'作成      :2011/07/14
'変更      :
'----------------------------------------------------------------------------------------------------
Public Enum ErrorSenderKind
    ''' <summary>
    ''' Implicit values are COMMON 0, ACCEPT 1, HOST 2 and PRINT 3. COMMON is 0 here as it is in
    ''' ErrorActionKind.
    ''' </summary>
    COMMON = 0
    ACCEPT
    HOST
    PRINT
End Enum
'----------------------------------------------------------------------------------------------------
'機能      :開票区該当なしの取得方法種類
'補足      :
'作成      :2011/07/19
'変更      :
'-------------------------------------------------------------------------------
Public Enum WayOfNoElectionKind
    ''' <summary>
    ''' NONE is -1, which makes COUNTING 0 and CONSTITUENCY 1 by implicit numbering. An unassigned
    ''' field therefore holds COUNTING, not NONE.
    ''' </summary>
    NONE = -1
    COUNTING      '開票区 ⇒ 管轄区 ⇒ (県選挙人名簿)
    CONSTITUENCY  '選挙区 ⇒ 管轄区 ⇒ (県選挙人名簿)
End Enum
'----------------------------------------------------------------------------------------------------
'機能      :投票者の追加種類
'補足      :
'作成      :2011/08/16
'変更      :
'-------------------------------------------------------------------------------
Public Enum TransPrefAddVoterKind
    ''' <summary>
    ''' VOTED_ADD is set to 0, and NONE follows ALWAYS_ADD with the implicit value 2. NONE is
    ''' therefore not the default; an unassigned field reads as VOTED_ADD.
    ''' </summary>
    VOTED_ADD = 0
    ALWAYS_ADD
    NONE
End Enum
'----------------------------------------------------------------------------------------------------
'機能      :投票画面表示区分種別（当日）
'補足      :
'作成      :2011/09/13
'変更      :
'----------------------------------------------------------------------------------------------------
Public Enum VoteViewKind
    ''' <summary>
    ''' NONE is Integer.MinValue, 投票率 is 0 and 投票数 follows as 1, so the default value 0 selects 投票率.
    ''' </summary>
    NONE = Integer.MinValue
    投票率 = 0
    投票数
End Enum
'----------------------------------------------------------------------------------------------------
'機能      :投票実績種類
'補足      :
'作成      :2011/08/19
'変更      :
'-------------------------------------------------------------------------------
Public Enum VoteStateKind
    ''' <summary>
    ''' Only 交付 is set explicitly, to 1, and the rest count on from it: 受理 2, 返票 3, 保留 4, 拒否 5, 期日前
    ''' 6, 当日 7, 交付無効 8, 受理無効 9, 名簿対照 10. Inserting a member anywhere but the end renumbers
    ''' everything after it, and 0 matches no member.
    ''' </summary>
    NONE = Integer.MinValue
    交付 = 1
    受理
    返票
    保留
    拒否
    期日前
    当日
    交付無効
    受理無効
    '名簿対照追加 2012/04/04-------------------------------------　ｽﾀｰﾄ
    名簿対照
    '名簿対照追加 2012/04/04-------------------------------------　ｴﾝﾄﾞ
End Enum
'----------------------------------------------------------------------------------------------------
'機能      :選挙の種類
'              
'補足      :
'          
'作成      :2011/08/19
'          
'変更      :
'          
'          
'-------------------------------------------------------------------------------
Public Enum ElectionKind
    ''' <summary>
    ''' NONE is Integer.MinValue and 衆小 starts at 1, so the members that follow run up to 国審 at 13.
    ''' 農業 restarts at 50, making 海区 51, 財産 52 and 土地 53, and 国民 is fixed at 99. A member added
    ''' after 国審 would take 14, and one added after 土地 would take 54.
    ''' </summary>
    NONE = Integer.MinValue
    衆小 = 1
    衆比
    衆補
    参小
    参比
    参補
    知事
    県議
    県補
    市長
    市議
    市補
    国審
    農業 = 50 '農委
    海区
    財産
    土地
    国民 = 99
End Enum
'----------------------------------------------------------------------------------------------------
'機能      :選挙名簿の種類
'              
'補足      :
'          
'作成      :2010/01/28
'          
'変更      :
'          
'          
'-------------------------------------------------------------------------------
Public Enum ElectionListKind
    ''' <summary>
    ''' 通常 is 0 and the next four follow as 農業委員会 1, 海区 2, 財産区 3 and 土地改良区 4, with 国民投票 fixed at 9.
    ''' These numbers differ from the same-named members of SystemDataKind (海区 is 2 here but 3
    ''' there), so a value cannot be carried between the two enums by a plain cast. An unassigned
    ''' field holds 0, which is 通常, not NONE.
    ''' </summary>
    NONE = Integer.MinValue
    通常 = 0             '一般
    農業委員会           '農委
    海区                 '海区
    財産区               '財産
    土地改良区           '土地
    '8      '署名 現在未使用
    '9      '国民
    国民投票 = 9
End Enum
'----------------------------------------------------------------------------------------------------
'機能      :グループ情報の権限列のビット（マスター権限の各項目）
'-------------------------------------------------------------------------------
Public Enum UserAccountCheckBoxMaster As Byte
    ''' <summary>
    ''' Each member is a single bit of the permission column, so members can be combined and tested
    ''' with Or and And. Each name spells its bit in binary; for example, Bit10000_Check is
    ''' &amp;H10, or 16. The lowest bit, &amp;H1, has no member.
    ''' </summary>
    Bit0010_Check = &H2
    Bit0100_Check = &H4
    Bit1000_Check = &H8
    Bit10000_Check = &H10
    Bit100000_Check = &H20
End Enum
'----------------------------------------------------------------------------------------------------
'機能      :認印記帳清冊の印刷可否
'-------------------------------------------------------------------------------
Public Enum VotePrintEnableKind
    只今の開始時刻から90分後で印刷可のみ
End Enum
'----------------------------------------------------------------------------------------------------
'機能      :別紙様式５の使用
'-------------------------------------------------------------------------------
Public Enum UseAnotherPaperRptVoteKind
    ''' <summary>
    ''' This is the only member, with the implicit value 0, which is also the default of any field
    ''' of this type.
    ''' </summary>
    AP_USE_1_2_3
End Enum
