-- Data the HTTP tests run on: one polling place with its area, users and their group.
-- Users (SENCOM W8 c_key 0): c_skey 番号, c_data ID, c_swk password, c_ad group, c_ad1 area, c_ad2 place.
INSERT INTO [グループ情報] ([グループ],[レベル],[R期日前受付],[R期日前代理登録],[R期日前入場券再発行],[R期日前返票],[R期日前投票状況],[R当日投票受付],[R当日代理登録],[R当日入場券再発行],[R当日返票],[R入場券返戻],[R入場券返戻世帯],[R不在受付],[R不在交付滞在地],[R不在交付施設],[R不在交付施設一括],[R不在交付郵便],[R不在交付船員（登録地）],[R不在交付船員（指定港）],[R不在交付国外],[R不在一般受理],[R不在受理施設一括],[R不在受理船員（指定港）],[R不在受理船員（洋上）],[R不在受理南極],[R不在返票],[R情報修正],[Rマスタ登録],[Rホスト連携],[Rサーバー管理],[R帳票],[Rバーコード設計],[Rラベル設計],[Rメッセージ設定],[R受付画面制御],[Rアカウント設定],[R動作区分],[R詳細設定],[R端末情報登録]) VALUES ('G1',3,1,1,1,1,1,1,1,1,1,1,1,1,1,1,1,1,1,1,1,1,1,1,1,1,1,1,1,1,1,1,1,1,1,1,1,1,1,1);
INSERT INTO [SENCOM] ([c_id],[c_key],[c_skey],[c_data],[c_swk],[c_ad],[c_ad1],[c_ad2]) VALUES ('W8','0','1','user1','pw1','G1','01','001');
INSERT INTO [SENCOM] ([c_id],[c_key],[c_skey],[c_data],[c_swk],[c_ad],[c_ad1],[c_ad2]) VALUES ('W8','0','2','user2','pw2','G1','01','001');
-- Places (c_key 1; c_ad1 the areas they belong to) and areas (c_key 2).
INSERT INTO [SENCOM] ([c_id],[c_key],[c_skey],[c_data],[c_ad1]) VALUES ('W8','1','001','第一投票所','01');
INSERT INTO [SENCOM] ([c_id],[c_key],[c_skey],[c_data]) VALUES ('W8','2','01','中央エリア');
