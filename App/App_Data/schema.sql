-- Application schema (T-SQL, SQL Server dialect): every table and view that the pages
-- Login, Accept, AcceptSelectList, SettingUserAccount, VoterList, VoterListResult and
-- VoteStateList read or write, with the library reads on their paths.
-- Types follow the code's use of each column; the eight 投票区情報..受付可能開票区情報 tables copy
-- Constituency.createTableSql. 速報集計時刻当日マスタ is left out on purpose: the code then reads
-- 汎用マスタ rows with ID 'TIM20' instead (Database.IsTable / FromViewToSQL).

-- Code master (sub-tables by c_id; users, places and areas are c_id 'W8') and settings master
CREATE TABLE [SENCOM](
    [c_id] nvarchar(2) COLLATE Japanese_CI_AS NOT NULL,
    [c_key] nvarchar(20) COLLATE Japanese_CI_AS NOT NULL,
    [c_skey] nvarchar(20) COLLATE Japanese_CI_AS NOT NULL,
    [c_data] nvarchar(200) COLLATE Japanese_CI_AS NULL,
    [c_wk] nvarchar(200) COLLATE Japanese_CI_AS NULL,
    [c_swk] nvarchar(200) COLLATE Japanese_CI_AS NULL,
    [c_ad] nvarchar(200) COLLATE Japanese_CI_AS NULL,
    [c_seki] nvarchar(400) COLLATE Japanese_CI_AS NULL,
    [c_scd] nvarchar(200) COLLATE Japanese_CI_AS NULL,
    [c_ad1] nvarchar(1000) COLLATE Japanese_CI_AS NULL,
    [c_ad2] nvarchar(200) COLLATE Japanese_CI_AS NULL,
    CONSTRAINT [PK_SENCOM] PRIMARY KEY CLUSTERED ([c_id],[c_key],[c_skey])
);

CREATE TABLE [汎用マスタ](
    [ID] nvarchar(5) COLLATE Japanese_CI_AS NULL,
    [設定端末] nvarchar(50) COLLATE Japanese_CI_AS NULL,
    [CodeI] int NULL,
    [CodeS] nvarchar(50) COLLATE Japanese_CI_AS NULL,
    [DataI] int NULL,
    [DataS] nvarchar(1000) COLLATE Japanese_CI_AS NULL,
    [DataD] datetime NULL,
    [UpdateTime] datetime NULL,
    [UpdateUser] nvarchar(20) COLLATE Japanese_CI_AS NULL
);

-- Users, groups and messages
CREATE TABLE [グループ情報](
    [グループ] nvarchar(10) COLLATE Japanese_CI_AS NOT NULL,
    [レベル] tinyint NULL,
    [R期日前受付] tinyint NULL,
    [R期日前代理登録] tinyint NULL,
    [R期日前入場券再発行] tinyint NULL,
    [R期日前返票] tinyint NULL,
    [R期日前投票状況] tinyint NULL,
    [R当日投票受付] tinyint NULL,
    [R当日代理登録] tinyint NULL,
    [R当日入場券再発行] tinyint NULL,
    [R当日返票] tinyint NULL,
    [R入場券返戻] tinyint NULL,
    [R入場券返戻世帯] tinyint NULL,
    [R不在受付] tinyint NULL,
    [R不在交付滞在地] tinyint NULL,
    [R不在交付施設] tinyint NULL,
    [R不在交付施設一括] tinyint NULL,
    [R不在交付郵便] tinyint NULL,
    [R不在交付船員（登録地）] tinyint NULL,
    [R不在交付船員（指定港）] tinyint NULL,
    [R不在交付国外] tinyint NULL,
    [R不在一般受理] tinyint NULL,
    [R不在受理施設一括] tinyint NULL,
    [R不在受理船員（指定港）] tinyint NULL,
    [R不在受理船員（洋上）] tinyint NULL,
    [R不在受理南極] tinyint NULL,
    [R不在返票] tinyint NULL,
    [R情報修正] tinyint NULL,
    [Rマスタ登録] tinyint NULL,
    [Rホスト連携] tinyint NULL,
    [Rサーバー管理] tinyint NULL,
    [R帳票] tinyint NULL,
    [Rバーコード設計] tinyint NULL,
    [Rラベル設計] tinyint NULL,
    [Rメッセージ設定] tinyint NULL,
    [R受付画面制御] tinyint NULL,
    [Rアカウント設定] tinyint NULL,
    [R動作区分] tinyint NULL,
    [R詳細設定] tinyint NULL,
    [R端末情報登録] tinyint NULL,
    [UpdateTime] datetime NULL,
    [UpdateUser] nvarchar(20) COLLATE Japanese_CI_AS NULL,
    CONSTRAINT [PK_グループ情報] PRIMARY KEY CLUSTERED ([グループ])
);

CREATE TABLE [ユーザー情報](
    [ID] nvarchar(20) COLLATE Japanese_CI_AS NULL,
    [パスワード] nvarchar(20) COLLATE Japanese_CI_AS NULL,
    [グループ] nvarchar(10) COLLATE Japanese_CI_AS NULL
);

CREATE TABLE [メッセージマスタ](
    [ID] smallint NOT NULL,
    [画面種別] tinyint NOT NULL,
    [表示状態] tinyint NULL,
    [メッセージ] nvarchar(1000) COLLATE Japanese_CI_AS NULL,
    [アイコン種別] tinyint NULL,
    [アイコンファイルパス] nvarchar(260) COLLATE Japanese_CI_AS NULL,
    [フラッシュ回数] tinyint NULL,
    [フラッシュ間隔] smallint NULL,
    [フラッシュ色1] int NULL,
    [フラッシュ色2] int NULL,
    [音声種別] tinyint NULL,
    [音声ファイルパス] nvarchar(260) COLLATE Japanese_CI_AS NULL,
    [ボックスタイトル] nvarchar(200) COLLATE Japanese_CI_AS NULL,
    [ボックス背景色] int NULL,
    [ボックス文字色] int NULL,
    [UpdateTime] datetime NULL,
    [UpdateUser] nvarchar(20) COLLATE Japanese_CI_AS NULL,
    CONSTRAINT [PK_メッセージマスタ] PRIMARY KEY CLUSTERED ([ID],[画面種別])
);

-- Districts and places (as Constituency.createTableSql / createTableKeySql build them)
CREATE TABLE [投票区情報](
    [投票区コード] nvarchar(10) COLLATE Japanese_CI_AS NOT NULL,
    [投票区名] nvarchar(200) COLLATE Japanese_CI_AS NULL,
    [投票所名] nvarchar(200) COLLATE Japanese_CI_AS NULL,
    [開設時間帯] nvarchar(80) COLLATE Japanese_CI_AS NULL,
    [住所] nvarchar(200) COLLATE Japanese_CI_AS NULL,
    [電話番号] nvarchar(20) COLLATE Japanese_CI_AS NULL,
    [FAX番号] nvarchar(20) COLLATE Japanese_CI_AS NULL,
    [開票区コード] nvarchar(5) COLLATE Japanese_CI_AS NULL,
    [指定投票区] tinyint NULL,
    [検索時背景色] int NULL,
    [UpdateTime] datetime NULL,
    [UpdateUser] nvarchar(20) COLLATE Japanese_CI_AS NULL,
    CONSTRAINT [PK_投票区情報] PRIMARY KEY CLUSTERED ([投票区コード])
);

CREATE TABLE [開票区情報](
    [開票区コード] nvarchar(5) COLLATE Japanese_CI_AS NOT NULL,
    [開票区名] nvarchar(200) COLLATE Japanese_CI_AS NULL,
    [開票区略称] nvarchar(3) COLLATE Japanese_CI_AS NULL,
    [PDFPath] nvarchar(200) COLLATE Japanese_CI_AS NULL,
    [検索時背景色] int NULL,
    [UpdateTime] datetime NULL,
    [UpdateUser] nvarchar(20) COLLATE Japanese_CI_AS NULL,
    CONSTRAINT [PK_開票区情報] PRIMARY KEY CLUSTERED ([開票区コード])
);

CREATE TABLE [選挙区情報](
    [選挙区コード] nvarchar(5) COLLATE Japanese_CI_AS NOT NULL,
    [選挙種別] nvarchar(14) COLLATE Japanese_CI_AS NULL,
    [選挙区名] nvarchar(200) COLLATE Japanese_CI_AS NULL,
    [表示用選挙区コード] nvarchar(5) COLLATE Japanese_CI_AS NULL,
    [検索時背景色] int NULL,
    [UpdateTime] datetime NULL,
    [UpdateUser] nvarchar(20) COLLATE Japanese_CI_AS NULL,
    CONSTRAINT [PK_選挙区情報] PRIMARY KEY CLUSTERED ([選挙区コード])
);

CREATE TABLE [受付場所情報](
    [受付場所コード] nvarchar(5) COLLATE Japanese_CI_AS NOT NULL,
    [受付場所名] nvarchar(200) COLLATE Japanese_CI_AS NULL,
    [背景色] int NULL,
    [UpdateTime] datetime NULL,
    [UpdateUser] nvarchar(20) COLLATE Japanese_CI_AS NULL,
    CONSTRAINT [PK_受付場所情報] PRIMARY KEY CLUSTERED ([受付場所コード])
);

CREATE TABLE [行政区情報](
    [行政区コード] nvarchar(6) COLLATE Japanese_CI_AS NOT NULL,
    [行政区名] nvarchar(100) COLLATE Japanese_CI_AS NULL,
    [選挙管理委員長名] nvarchar(100) COLLATE Japanese_CI_AS NULL,
    [検索時背景色] int NULL,
    [UpdateTime] datetime NULL,
    [UpdateUser] nvarchar(20) COLLATE Japanese_CI_AS NULL,
    CONSTRAINT [PK_行政区情報] PRIMARY KEY CLUSTERED ([行政区コード])
);

CREATE TABLE [選挙区内開票区情報](
    [選挙区コード] nvarchar(5) COLLATE Japanese_CI_AS NOT NULL,
    [開票区コード] nvarchar(5) COLLATE Japanese_CI_AS NOT NULL,
    [UpdateTime] datetime NULL,
    [UpdateUser] nvarchar(20) COLLATE Japanese_CI_AS NULL,
    CONSTRAINT [PK_選挙区内開票区情報] PRIMARY KEY CLUSTERED ([選挙区コード],[開票区コード])
);

CREATE TABLE [行政区内開票区情報](
    [行政区コード] nvarchar(6) COLLATE Japanese_CI_AS NOT NULL,
    [開票区コード] nvarchar(5) COLLATE Japanese_CI_AS NOT NULL,
    [UpdateTime] datetime NULL,
    [UpdateUser] nvarchar(20) COLLATE Japanese_CI_AS NULL,
    CONSTRAINT [PK_行政区内開票区情報] PRIMARY KEY CLUSTERED ([行政区コード],[開票区コード])
);

CREATE TABLE [受付可能開票区情報](
    [受付場所コード] nvarchar(5) COLLATE Japanese_CI_AS NOT NULL,
    [開票区コード] nvarchar(5) COLLATE Japanese_CI_AS NOT NULL,
    [UpdateTime] datetime NULL,
    [UpdateUser] nvarchar(20) COLLATE Japanese_CI_AS NULL,
    CONSTRAINT [PK_受付可能開票区情報] PRIMARY KEY CLUSTERED ([受付場所コード],[開票区コード])
);

-- Old district masters as views over the tables above (bodies as in Constituency.ChangeoverData)
CREATE VIEW [投票区マスタ] AS SELECT [投票区コード]AS[c_key],[投票区名]AS[c_data],[開票区コード]AS[c_swk],[開設時間帯]AS[c_ad],([住所]+','+[電話番号]+','+[FAX番号])AS[c_seki],[投票所名]AS[c_ad2] FROM 投票区情報;

CREATE VIEW [受付場所マスタ] AS SELECT [受付場所コード]AS[c_key],[受付場所名]AS[c_data] FROM 受付場所情報;

-- Elections and witnesses
CREATE TABLE [選挙情報](
    [ID] int NOT NULL,
    [選挙種別] int NULL,
    [執行日] datetime NULL,
    [選挙正式名称] nvarchar(200) COLLATE Japanese_CI_AS NULL,
    [選挙名称] nvarchar(100) COLLATE Japanese_CI_AS NULL,
    [選挙略称] nvarchar(50) COLLATE Japanese_CI_AS NULL,
    [公示告示日] datetime NULL,
    [在外交付開始日] datetime NULL,
    [交付開始日] datetime NULL,
    [交付終了日] datetime NULL,
    [受理開始日] datetime NULL,
    [期日前開始日] datetime NULL,
    [登録基準日] datetime NULL,
    [執行日満年齢] int NULL,
    CONSTRAINT [PK_選挙情報] PRIMARY KEY CLUSTERED ([ID])
);

CREATE TABLE [投票立会人情報](
    [選挙ID] int NULL,
    [立会人名] nvarchar(100) COLLATE Japanese_CI_AS NULL,
    [投票日] datetime NULL
);

-- Electors (dates 生年月日, 再転入回復日, 異動日.. are yyyyMMdd integers)
CREATE TABLE [選挙人台帳](
    [個人番号] bigint NOT NULL,
    [名簿区分] nvarchar(1) COLLATE Japanese_CI_AS NOT NULL,
    [執行日] datetime NOT NULL,
    [投票区コード] nvarchar(10) COLLATE Japanese_CI_AS NULL,
    [簿冊番号] int NULL,
    [頁番号] int NULL,
    [行番号] int NULL,
    [性別] int NULL,
    [生年月日] int NULL,
    [カナ氏名] nvarchar(100) COLLATE Japanese_CI_AS NULL,
    [漢字氏名] nvarchar(100) COLLATE Japanese_CI_AS NULL,
    [住所コード] nvarchar(20) COLLATE Japanese_CI_AS NULL,
    [現住所１] nvarchar(200) COLLATE Japanese_CI_AS NULL,
    [現住所２] nvarchar(200) COLLATE Japanese_CI_AS NULL,
    [国籍区分] nvarchar(10) COLLATE Japanese_CI_AS NULL,
    [続柄コード] nvarchar(10) COLLATE Japanese_CI_AS NULL,
    [選挙人属性] nvarchar(10) COLLATE Japanese_CI_AS NULL,
    [修正理由] nvarchar(10) COLLATE Japanese_CI_AS NULL,
    [世帯コード] bigint NULL,
    [バーコード] nvarchar(100) COLLATE Japanese_CI_AS NULL,
    [予備４] nvarchar(100) COLLATE Japanese_CI_AS NULL,
    [異動先郵便番号] nvarchar(10) COLLATE Japanese_CI_AS NULL,
    [異動先住所１] nvarchar(200) COLLATE Japanese_CI_AS NULL,
    [異動先住所２] nvarchar(200) COLLATE Japanese_CI_AS NULL,
    [再転入回復日] int NULL,
    [メモ] nvarchar(max) COLLATE Japanese_CI_AS NULL,
    CONSTRAINT [PK_選挙人台帳] PRIMARY KEY CLUSTERED ([個人番号],[名簿区分],[執行日])
);

CREATE TABLE [選挙人台帳付帯情報](
    [個人番号] bigint NOT NULL,
    [名簿区分] nvarchar(1) COLLATE Japanese_CI_AS NOT NULL,
    [執行日] datetime NOT NULL,
    [項目１] nvarchar(200) COLLATE Japanese_CI_AS NULL,
    [項目２] nvarchar(200) COLLATE Japanese_CI_AS NULL,
    [項目３] nvarchar(200) COLLATE Japanese_CI_AS NULL,
    [項目４] nvarchar(200) COLLATE Japanese_CI_AS NULL,
    [項目５] nvarchar(200) COLLATE Japanese_CI_AS NULL,
    [項目６] nvarchar(200) COLLATE Japanese_CI_AS NULL,
    [項目７] nvarchar(200) COLLATE Japanese_CI_AS NULL,
    [項目８] nvarchar(200) COLLATE Japanese_CI_AS NULL,
    [項目９] nvarchar(200) COLLATE Japanese_CI_AS NULL,
    [項目１０] nvarchar(200) COLLATE Japanese_CI_AS NULL,
    CONSTRAINT [PK_選挙人台帳付帯情報] PRIMARY KEY CLUSTERED ([個人番号],[名簿区分],[執行日])
);

CREATE TABLE [選挙人異動情報](
    [個人番号] bigint NULL,
    [名簿区分] nvarchar(1) COLLATE Japanese_CI_AS NULL,
    [執行日] datetime NULL,
    [異動日] int NULL,
    [異動事由種別] int NULL,
    [異動事由コード] int NULL,
    [異動届出日] int NULL,
    [異動処理日] int NULL
);

CREATE TABLE [入場券返送情報](
    [個人番号] bigint NULL,
    [名簿区分] nvarchar(1) COLLATE Japanese_CI_AS NULL,
    [執行日] datetime NULL,
    [入場券返送理由] nvarchar(10) COLLATE Japanese_CI_AS NULL,
    [入場券返送日] datetime NULL,
    [入場券再発行理由] nvarchar(10) COLLATE Japanese_CI_AS NULL,
    [入場券再発行日] datetime NULL,
    [問い合わせ日] datetime NULL
);

-- Vote / accept records (one row per voter, election and revision; the live row has 取消日時 NULL)
CREATE TABLE [投票情報](
    [個人番号] bigint NOT NULL,
    [名簿区分] nvarchar(1) COLLATE Japanese_CI_AS NOT NULL,
    [執行日] datetime NOT NULL,
    [選挙ID] smallint NOT NULL,
    [処理ID] int NOT NULL,
    [取消日時] datetime NULL,
    [受付区分] nvarchar(2) COLLATE Japanese_CI_AS NULL,
    [投票状態] nvarchar(2) COLLATE Japanese_CI_AS NULL,
    [投票事由] nvarchar(10) COLLATE Japanese_CI_AS NULL,
    [投票方法] nvarchar(10) COLLATE Japanese_CI_AS NULL,
    [代理事由] nvarchar(10) COLLATE Japanese_CI_AS NULL,
    [代理補助者氏名１] nvarchar(100) COLLATE Japanese_CI_AS NULL,
    [代理補助者氏名２] nvarchar(100) COLLATE Japanese_CI_AS NULL,
    [不在請求日] datetime NULL,
    [不在請求方法] nvarchar(10) COLLATE Japanese_CI_AS NULL,
    [不在請求者区分] nvarchar(10) COLLATE Japanese_CI_AS NULL,
    [不在交付日] datetime NULL,
    [不在交付方法] nvarchar(10) COLLATE Japanese_CI_AS NULL,
    [不在交付場所] nvarchar(20) COLLATE Japanese_CI_AS NULL,
    [不在交付処理日時] datetime NULL,
    [不在交付処理端末] nvarchar(50) COLLATE Japanese_CI_AS NULL,
    [不在交付一括処理ID] int NULL,
    [不在施設番号] nvarchar(20) COLLATE Japanese_CI_AS NULL,
    [滞在地転送先郵便番号] nvarchar(10) COLLATE Japanese_CI_AS NULL,
    [滞在地転送先住所１] nvarchar(200) COLLATE Japanese_CI_AS NULL,
    [滞在地転送先住所２] nvarchar(200) COLLATE Japanese_CI_AS NULL,
    [不在受理日] datetime NULL,
    [不在受理方法] nvarchar(10) COLLATE Japanese_CI_AS NULL,
    [不在受理結果] nvarchar(10) COLLATE Japanese_CI_AS NULL,
    [不在受理場所] nvarchar(20) COLLATE Japanese_CI_AS NULL,
    [不在受理処理日時] datetime NULL,
    [不在受理処理端末] nvarchar(50) COLLATE Japanese_CI_AS NULL,
    [不在受理一括処理ID] int NULL,
    [不在証明書発行] tinyint NULL,
    [投票日] datetime NULL,
    [投票場所] nvarchar(20) COLLATE Japanese_CI_AS NULL,
    [投票結果] nvarchar(10) COLLATE Japanese_CI_AS NULL,
    [投票処理日時] datetime NULL,
    [投票処理端末] nvarchar(50) COLLATE Japanese_CI_AS NULL,
    [投票立会人１] nvarchar(100) COLLATE Japanese_CI_AS NULL,
    [投票立会人２] nvarchar(100) COLLATE Japanese_CI_AS NULL,
    [名簿対照処理日時] datetime NULL,
    [名簿対照処理端末] nvarchar(50) COLLATE Japanese_CI_AS NULL,
    [返票事由] nvarchar(10) COLLATE Japanese_CI_AS NULL,
    [返票受付場所] nvarchar(20) COLLATE Japanese_CI_AS NULL,
    [拒否理由] nvarchar(10) COLLATE Japanese_CI_AS NULL,
    [UpdateTime] datetime NULL,
    [UpdateUser] nvarchar(20) COLLATE Japanese_CI_AS NULL,
    CONSTRAINT [PK_投票情報] PRIMARY KEY CLUSTERED ([個人番号],[名簿区分],[執行日],[選挙ID],[処理ID])
);

-- Code masters of the SENCOM shape kept as their own tables (c_key code, c_skey sub key, c_data name)
CREATE TABLE [選挙種別マスタ](
    [c_key] nvarchar(20) COLLATE Japanese_CI_AS NULL,
    [c_skey] nvarchar(20) COLLATE Japanese_CI_AS NULL,
    [c_data] nvarchar(200) COLLATE Japanese_CI_AS NULL,
    [c_wk] nvarchar(200) COLLATE Japanese_CI_AS NULL,
    [c_swk] nvarchar(200) COLLATE Japanese_CI_AS NULL,
    [c_ad] nvarchar(200) COLLATE Japanese_CI_AS NULL,
    [c_seki] nvarchar(400) COLLATE Japanese_CI_AS NULL
);

CREATE TABLE [選挙区分マスタ](
    [c_key] nvarchar(20) COLLATE Japanese_CI_AS NULL,
    [c_skey] nvarchar(20) COLLATE Japanese_CI_AS NULL,
    [c_data] nvarchar(200) COLLATE Japanese_CI_AS NULL
);

CREATE TABLE [名簿区分マスタ](
    [c_key] nvarchar(20) COLLATE Japanese_CI_AS NULL,
    [c_skey] nvarchar(20) COLLATE Japanese_CI_AS NULL,
    [c_data] nvarchar(200) COLLATE Japanese_CI_AS NULL
);

CREATE TABLE [国籍区分マスタ](
    [c_key] nvarchar(20) COLLATE Japanese_CI_AS NULL,
    [c_skey] nvarchar(20) COLLATE Japanese_CI_AS NULL,
    [c_data] nvarchar(200) COLLATE Japanese_CI_AS NULL
);

CREATE TABLE [町丁目マスタ](
    [c_key] nvarchar(20) COLLATE Japanese_CI_AS NULL,
    [c_skey] nvarchar(20) COLLATE Japanese_CI_AS NULL,
    [c_data] nvarchar(200) COLLATE Japanese_CI_AS NULL
);

CREATE TABLE [続柄コードマスタ](
    [c_key] nvarchar(20) COLLATE Japanese_CI_AS NULL,
    [c_skey] nvarchar(20) COLLATE Japanese_CI_AS NULL,
    [c_data] nvarchar(200) COLLATE Japanese_CI_AS NULL
);

CREATE TABLE [選挙人属性マスタ](
    [c_key] nvarchar(20) COLLATE Japanese_CI_AS NULL,
    [c_skey] nvarchar(20) COLLATE Japanese_CI_AS NULL,
    [c_data] nvarchar(200) COLLATE Japanese_CI_AS NULL
);

CREATE TABLE [修正理由マスタ](
    [c_key] nvarchar(20) COLLATE Japanese_CI_AS NULL,
    [c_skey] nvarchar(20) COLLATE Japanese_CI_AS NULL,
    [c_data] nvarchar(200) COLLATE Japanese_CI_AS NULL
);

CREATE TABLE [入場券返送理由マスタ](
    [c_key] nvarchar(20) COLLATE Japanese_CI_AS NULL,
    [c_skey] nvarchar(20) COLLATE Japanese_CI_AS NULL,
    [c_data] nvarchar(200) COLLATE Japanese_CI_AS NULL
);

CREATE TABLE [入場券再発行理由マスタ](
    [c_key] nvarchar(20) COLLATE Japanese_CI_AS NULL,
    [c_skey] nvarchar(20) COLLATE Japanese_CI_AS NULL,
    [c_data] nvarchar(200) COLLATE Japanese_CI_AS NULL
);

CREATE TABLE [投票事由マスタ](
    [c_key] nvarchar(20) COLLATE Japanese_CI_AS NULL,
    [c_skey] nvarchar(20) COLLATE Japanese_CI_AS NULL,
    [c_data] nvarchar(200) COLLATE Japanese_CI_AS NULL
);

CREATE TABLE [請求区分マスタ](
    [c_key] nvarchar(20) COLLATE Japanese_CI_AS NULL,
    [c_skey] nvarchar(20) COLLATE Japanese_CI_AS NULL,
    [c_data] nvarchar(200) COLLATE Japanese_CI_AS NULL
);

CREATE TABLE [不在受理結果マスタ](
    [c_key] nvarchar(20) COLLATE Japanese_CI_AS NULL,
    [c_skey] nvarchar(20) COLLATE Japanese_CI_AS NULL,
    [c_data] nvarchar(200) COLLATE Japanese_CI_AS NULL
);

CREATE TABLE [代理事由マスタ](
    [c_key] nvarchar(20) COLLATE Japanese_CI_AS NULL,
    [c_skey] nvarchar(20) COLLATE Japanese_CI_AS NULL,
    [c_data] nvarchar(200) COLLATE Japanese_CI_AS NULL
);

CREATE TABLE [返票事由マスタ](
    [c_key] nvarchar(20) COLLATE Japanese_CI_AS NULL,
    [c_skey] nvarchar(20) COLLATE Japanese_CI_AS NULL,
    [c_data] nvarchar(200) COLLATE Japanese_CI_AS NULL
);

CREATE TABLE [拒否理由マスタ](
    [c_key] nvarchar(20) COLLATE Japanese_CI_AS NULL,
    [c_skey] nvarchar(20) COLLATE Japanese_CI_AS NULL,
    [c_data] nvarchar(200) COLLATE Japanese_CI_AS NULL
);

CREATE TABLE [不在請求者区分マスタ](
    [c_key] nvarchar(20) COLLATE Japanese_CI_AS NULL,
    [c_skey] nvarchar(20) COLLATE Japanese_CI_AS NULL,
    [c_data] nvarchar(200) COLLATE Japanese_CI_AS NULL
);

CREATE TABLE [不在交付方法マスタ](
    [c_key] nvarchar(20) COLLATE Japanese_CI_AS NULL,
    [c_skey] nvarchar(20) COLLATE Japanese_CI_AS NULL,
    [c_data] nvarchar(200) COLLATE Japanese_CI_AS NULL
);

CREATE TABLE [不在受理方法マスタ](
    [c_key] nvarchar(20) COLLATE Japanese_CI_AS NULL,
    [c_skey] nvarchar(20) COLLATE Japanese_CI_AS NULL,
    [c_data] nvarchar(200) COLLATE Japanese_CI_AS NULL
);

CREATE TABLE [施設マスタ](
    [c_key] nvarchar(20) COLLATE Japanese_CI_AS NULL,
    [c_skey] nvarchar(20) COLLATE Japanese_CI_AS NULL,
    [c_data] nvarchar(200) COLLATE Japanese_CI_AS NULL
);

CREATE TABLE [和暦マスタ](
    [c_key] nvarchar(20) COLLATE Japanese_CI_AS NULL,
    [c_skey] nvarchar(20) COLLATE Japanese_CI_AS NULL,
    [c_data] nvarchar(200) COLLATE Japanese_CI_AS NULL,
    [c_wk] nvarchar(200) COLLATE Japanese_CI_AS NULL
);

-- Code masters that are SENCOM rows of a known c_id (names in VoterList through GET_SEN_COM
-- '03'/'12'/'R7'; code widths in SystemSetting through c_id '00')
CREATE VIEW [投票方法マスタ] AS SELECT [c_key],[c_skey],[c_data],[c_wk],[c_swk],[c_ad],[c_seki],[c_scd],[c_ad1],[c_ad2] FROM [SENCOM] WHERE [c_id]='03';

CREATE VIEW [投票状態マスタ] AS SELECT [c_key],[c_skey],[c_data],[c_wk],[c_swk],[c_ad],[c_seki],[c_scd],[c_ad1],[c_ad2] FROM [SENCOM] WHERE [c_id]='12';

CREATE VIEW [受付区分マスタ] AS SELECT [c_key],[c_skey],[c_data],[c_wk],[c_swk],[c_ad],[c_seki],[c_scd],[c_ad1],[c_ad2] FROM [SENCOM] WHERE [c_id]='R7';

CREATE VIEW [目次マスタ] AS SELECT [c_key],[c_skey],[c_data],[c_wk],[c_swk],[c_ad],[c_seki],[c_scd],[c_ad1],[c_ad2] FROM [SENCOM] WHERE [c_id]='00';

-- Masters of the 汎用マスタ shape (CodeI/CodeS codes, DataI/DataS/DataD values)
CREATE TABLE [執行日IDマスタ](
    [CodeI] int NULL,
    [DataD] datetime NULL
);

CREATE TABLE [不可能選挙マスタ](
    [CodeI] int NULL,
    [CodeS] nvarchar(50) COLLATE Japanese_CI_AS NULL
);

CREATE TABLE [バーコード設計マスタ](
    [CodeI] int NULL,
    [DataI] int NULL,
    [DataS] nvarchar(100) COLLATE Japanese_CI_AS NULL
);

CREATE TABLE [ホスト変換名簿区分マスタ](
    [CodeS] nvarchar(50) COLLATE Japanese_CI_AS NULL,
    [DataS] nvarchar(100) COLLATE Japanese_CI_AS NULL
);

CREATE TABLE [異動事由一般マスタ](
    [CodeI] int NULL,
    [DataS] nvarchar(200) COLLATE Japanese_CI_AS NULL
);

-- Move reasons
CREATE TABLE [異動事由コードマスタ](
    [名簿区分] nvarchar(1) COLLATE Japanese_CI_AS NOT NULL,
    [異動事由種別] int NOT NULL,
    [異動事由コード] int NOT NULL,
    [名称] nvarchar(100) COLLATE Japanese_CI_AS NULL,
    [短縮名] nvarchar(50) COLLATE Japanese_CI_AS NULL,
    [抄本表記] nvarchar(100) COLLATE Japanese_CI_AS NULL,
    [優先順位] int NULL,
    CONSTRAINT [PK_異動事由コードマスタ] PRIMARY KEY CLUSTERED ([名簿区分],[異動事由種別],[異動事由コード])
);
