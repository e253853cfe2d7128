-- Data of the Accept page action tests (added to accept.sql): settings, reasons for refusal and proxy votes, a third place with its user (for the vote counts), and voters of 投票区 001.
-- The 汎用マスタ settings are read once SENCOM names the prefecture (c_id 17) and the city (18); WKZ00 1 shows 家族全員,
-- WKU20 7 (AcceptLevelDayChange) 0 lets users of any level change the accept day.
INSERT INTO [SENCOM] ([c_id],[c_key],[c_skey],[c_data],[c_wk]) VALUES ('17','0','0','東京都','13');
INSERT INTO [SENCOM] ([c_id],[c_key],[c_skey],[c_data],[c_wk]) VALUES ('18','0','0','中央市','13100');
INSERT INTO [汎用マスタ] ([ID],[CodeI],[DataI]) VALUES ('WKZ00',1,1);
INSERT INTO [汎用マスタ] ([ID],[CodeI],[DataI]) VALUES ('WKU20',7,0);
INSERT INTO [拒否理由マスタ] ([c_key],[c_data]) VALUES ('1','本人確認不可');
INSERT INTO [拒否理由マスタ] ([c_key],[c_data]) VALUES ('2','投票所内の秩序違反');
INSERT INTO [代理事由マスタ] ([c_key],[c_data]) VALUES ('1','身体の故障');
INSERT INTO [代理事由マスタ] ([c_key],[c_data]) VALUES ('2','文盲');
INSERT INTO [SENCOM] ([c_id],[c_key],[c_skey],[c_data],[c_ad1]) VALUES ('W8','1','003','第三投票所','01');
INSERT INTO [SENCOM] ([c_id],[c_key],[c_skey],[c_data],[c_swk],[c_ad],[c_ad1],[c_ad2]) VALUES ('W8','0','3','user3','pw3','G1','01','003');
-- 2001 is refused, 2002 has voted (cancel), 2003 has voted by proxy (投票方法 3) with one helper, 2004 is 16 on the day,
-- 2007 has voted in both elections, 2005 (male) and 2006 (female) voted at place 003: one vote each counts there, a refusal and a cancelled vote do not.
INSERT INTO [選挙人台帳] ([個人番号],[名簿区分],[執行日],[投票区コード],[簿冊番号],[頁番号],[行番号],[性別],[生年月日],[カナ氏名],[漢字氏名],[現住所１],[世帯コード]) VALUES (2001,'0',CONVERT(datetime,CONVERT(nvarchar,GETDATE(),111),111),'001',1,4,1,2,19500303,'ﾀｶﾊｼ ﾖｳｺ','高橋　洋子','中央町5-1',6001);
INSERT INTO [選挙人台帳] ([個人番号],[名簿区分],[執行日],[投票区コード],[簿冊番号],[頁番号],[行番号],[性別],[生年月日],[カナ氏名],[漢字氏名],[現住所１],[世帯コード]) VALUES (2002,'0',CONVERT(datetime,CONVERT(nvarchar,GETDATE(),111),111),'001',1,4,2,1,19550404,'ﾀﾅｶ ｼﾞﾛｳ','田中　次郎','中央町5-2',6002);
INSERT INTO [選挙人台帳] ([個人番号],[名簿区分],[執行日],[投票区コード],[簿冊番号],[頁番号],[行番号],[性別],[生年月日],[カナ氏名],[漢字氏名],[現住所１],[世帯コード]) VALUES (2003,'0',CONVERT(datetime,CONVERT(nvarchar,GETDATE(),111),111),'001',1,4,3,2,19600606,'ｲﾄｳ ｹｲｺ','伊藤　恵子','中央町5-3',6003);
INSERT INTO [選挙人台帳] ([個人番号],[名簿区分],[執行日],[投票区コード],[簿冊番号],[頁番号],[行番号],[性別],[生年月日],[カナ氏名],[漢字氏名],[現住所１],[世帯コード]) VALUES (2004,'0',CONVERT(datetime,CONVERT(nvarchar,GETDATE(),111),111),'001',1,4,4,1,CONVERT(int,CONVERT(nvarchar,GETDATE(),112))-160000,'ﾜﾀﾅﾍﾞ ｼｮｳ','渡辺　翔','中央町5-4',6004);
INSERT INTO [選挙人台帳] ([個人番号],[名簿区分],[執行日],[投票区コード],[簿冊番号],[頁番号],[行番号],[性別],[生年月日],[カナ氏名],[漢字氏名],[現住所１],[世帯コード]) VALUES (2005,'0',CONVERT(datetime,CONVERT(nvarchar,GETDATE(),111),111),'001',1,5,1,1,19700101,'ｺﾊﾞﾔｼ ﾏｺﾄ','小林　誠','中央町6-1',6005);
INSERT INTO [選挙人台帳] ([個人番号],[名簿区分],[執行日],[投票区コード],[簿冊番号],[頁番号],[行番号],[性別],[生年月日],[カナ氏名],[漢字氏名],[現住所１],[世帯コード]) VALUES (2006,'0',CONVERT(datetime,CONVERT(nvarchar,GETDATE(),111),111),'001',1,5,2,2,19700202,'ｺﾊﾞﾔｼ ﾕｷ','小林　由紀','中央町6-1',6005);
INSERT INTO [選挙人台帳] ([個人番号],[名簿区分],[執行日],[投票区コード],[簿冊番号],[頁番号],[行番号],[性別],[生年月日],[カナ氏名],[漢字氏名],[現住所１],[世帯コード]) VALUES (2007,'0',CONVERT(datetime,CONVERT(nvarchar,GETDATE(),111),111),'001',1,5,3,1,19800808,'ﾏﾂﾓﾄ ｹﾝ','松本　健','中央町6-3',6007);
INSERT INTO [投票情報] ([個人番号],[名簿区分],[執行日],[選挙ID],[処理ID],[受付区分],[投票状態],[投票方法],[投票日],[投票場所],[投票結果],[投票処理日時],[UpdateTime],[UpdateUser]) VALUES (2002,'0',CONVERT(datetime,CONVERT(nvarchar,GETDATE(),111),111),1,0,'02','7','1',CONVERT(datetime,CONVERT(nvarchar,GETDATE(),111),111),'001','1',GETDATE(),GETDATE(),'user1');
INSERT INTO [投票情報] ([個人番号],[名簿区分],[執行日],[選挙ID],[処理ID],[受付区分],[投票状態],[投票方法],[投票日],[投票場所],[投票結果],[投票処理日時],[代理補助者氏名１],[UpdateTime],[UpdateUser]) VALUES (2003,'0',CONVERT(datetime,CONVERT(nvarchar,GETDATE(),111),111),1,0,'02','7','3',CONVERT(datetime,CONVERT(nvarchar,GETDATE(),111),111),'001','1',GETDATE(),'補助花子',GETDATE(),'user1');
INSERT INTO [投票情報] ([個人番号],[名簿区分],[執行日],[選挙ID],[処理ID],[受付区分],[投票状態],[投票方法],[投票日],[投票場所],[投票結果],[投票処理日時],[UpdateTime],[UpdateUser]) VALUES (2007,'0',CONVERT(datetime,CONVERT(nvarchar,GETDATE(),111),111),1,0,'02','7','1',CONVERT(datetime,CONVERT(nvarchar,GETDATE(),111),111),'001','1',GETDATE(),GETDATE(),'user1');
INSERT INTO [投票情報] ([個人番号],[名簿区分],[執行日],[選挙ID],[処理ID],[受付区分],[投票状態],[投票方法],[投票日],[投票場所],[投票結果],[投票処理日時],[UpdateTime],[UpdateUser]) VALUES (2007,'0',CONVERT(datetime,CONVERT(nvarchar,GETDATE(),111),111),2,0,'02','7','1',CONVERT(datetime,CONVERT(nvarchar,GETDATE(),111),111),'001','1',GETDATE(),GETDATE(),'user1');
INSERT INTO [投票情報] ([個人番号],[名簿区分],[執行日],[選挙ID],[処理ID],[受付区分],[投票状態],[投票方法],[投票日],[投票場所],[投票結果],[投票処理日時],[UpdateTime],[UpdateUser]) VALUES (2005,'0',CONVERT(datetime,CONVERT(nvarchar,GETDATE(),111),111),1,0,'02','7','1',CONVERT(datetime,CONVERT(nvarchar,GETDATE(),111),111),'003','1',GETDATE(),GETDATE(),'user1');
INSERT INTO [投票情報] ([個人番号],[名簿区分],[執行日],[選挙ID],[処理ID],[受付区分],[投票状態],[投票方法],[投票日],[投票場所],[投票結果],[投票処理日時],[UpdateTime],[UpdateUser]) VALUES (2005,'0',CONVERT(datetime,CONVERT(nvarchar,GETDATE(),111),111),2,0,'02','5','1',CONVERT(datetime,CONVERT(nvarchar,GETDATE(),111),111),'003','1',GETDATE(),GETDATE(),'user1');
INSERT INTO [投票情報] ([個人番号],[名簿区分],[執行日],[選挙ID],[処理ID],[受付区分],[投票状態],[投票方法],[投票日],[投票場所],[投票結果],[投票処理日時],[UpdateTime],[UpdateUser]) VALUES (2006,'0',CONVERT(datetime,CONVERT(nvarchar,GETDATE(),111),111),1,0,'02','7','1',CONVERT(datetime,CONVERT(nvarchar,GETDATE(),111),111),'003','1',GETDATE(),GETDATE(),'user1');
INSERT INTO [投票情報] ([個人番号],[名簿区分],[執行日],[選挙ID],[処理ID],[取消日時],[受付区分],[投票状態],[投票方法],[投票日],[投票場所],[投票結果],[投票処理日時],[UpdateTime],[UpdateUser]) VALUES (2006,'0',CONVERT(datetime,CONVERT(nvarchar,GETDATE(),111),111),2,0,GETDATE(),'02','7','1',CONVERT(datetime,CONVERT(nvarchar,GETDATE(),111),111),'003','1',GETDATE(),GETDATE(),'user1');
