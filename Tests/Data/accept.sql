-- Data of the Accept page tests: two elections held today, voters of today's 執行日 in 投票区 001 (the
-- user's place, area 01) and 002 (another area); today is CONVERT(datetime,CONVERT(nvarchar,GETDATE(),111),111).
INSERT INTO [SENCOM] ([c_id],[c_key],[c_skey],[c_data]) VALUES ('W8','2','02','南エリア');
INSERT INTO [SENCOM] ([c_id],[c_key],[c_skey],[c_data],[c_ad1]) VALUES ('W8','1','002','第二投票所','02');
INSERT INTO [和暦マスタ] ([c_key],[c_skey],[c_data],[c_wk]) VALUES ('3','19261225','昭和','S');
INSERT INTO [和暦マスタ] ([c_key],[c_skey],[c_data],[c_wk]) VALUES ('4','19890108','平成','H');
INSERT INTO [和暦マスタ] ([c_key],[c_skey],[c_data],[c_wk]) VALUES ('5','20190501','令和','R');
INSERT INTO [選挙種別マスタ] ([c_key],[c_data],[c_wk],[c_swk],[c_seki],[c_ad]) VALUES ('10','市長選挙','3','0','市長選挙','市長');
INSERT INTO [選挙種別マスタ] ([c_key],[c_data],[c_wk],[c_swk],[c_seki],[c_ad]) VALUES ('11','市議会議員選挙','3','0','市議会議員選挙','市議');
INSERT INTO [選挙区分マスタ] ([c_key],[c_data]) VALUES ('3','市政');
INSERT INTO [名簿区分マスタ] ([c_key],[c_data]) VALUES ('0','通常');
INSERT INTO [選挙情報] ([ID],[選挙種別],[執行日],[選挙正式名称],[選挙名称],[選挙略称],[執行日満年齢]) VALUES (1,10,CONVERT(datetime,CONVERT(nvarchar,GETDATE(),111),111),'市長選挙','市長選挙','市長',18);
INSERT INTO [選挙情報] ([ID],[選挙種別],[執行日],[選挙正式名称],[選挙名称],[選挙略称],[執行日満年齢]) VALUES (2,11,CONVERT(datetime,CONVERT(nvarchar,GETDATE(),111),111),'市議会議員選挙','市議会議員選挙','市議',18);
-- Roll number fields as a barcode holds them: 投票区コード, 簿冊番号, 頁番号, 行番号
INSERT INTO [バーコード設計マスタ] ([CodeI],[DataI],[DataS]) VALUES (0,1,'000');
INSERT INTO [バーコード設計マスタ] ([CodeI],[DataI],[DataS]) VALUES (1,2,'00');
INSERT INTO [バーコード設計マスタ] ([CodeI],[DataI],[DataS]) VALUES (2,3,'00');
INSERT INTO [バーコード設計マスタ] ([CodeI],[DataI],[DataS]) VALUES (3,4,'00');
INSERT INTO [投票区情報] ([投票区コード],[投票区名],[投票所名],[開票区コード]) VALUES ('001','第一投票区','第一小学校','01');
INSERT INTO [投票区情報] ([投票区コード],[投票区名],[投票所名],[開票区コード]) VALUES ('002','第二投票区','第二小学校','01');
INSERT INTO [開票区情報] ([開票区コード],[開票区名]) VALUES ('01','中央開票区');
-- Voters: a household of two (世帯コード 5001; 1002 has voted for election 1 here), two of the same kana
-- name and birthday (1003 in 投票区 001, 1004 in 002), one with a memo (1005).
INSERT INTO [選挙人台帳] ([個人番号],[名簿区分],[執行日],[投票区コード],[簿冊番号],[頁番号],[行番号],[性別],[生年月日],[カナ氏名],[漢字氏名],[現住所１],[世帯コード]) VALUES (1001,'0',CONVERT(datetime,CONVERT(nvarchar,GETDATE(),111),111),'001',1,1,1,1,19700505,'ﾔﾏﾀﾞ ﾀﾛｳ','山田　太郎','中央町1-1',5001);
INSERT INTO [選挙人台帳] ([個人番号],[名簿区分],[執行日],[投票区コード],[簿冊番号],[頁番号],[行番号],[性別],[生年月日],[カナ氏名],[漢字氏名],[現住所１],[世帯コード]) VALUES (1002,'0',CONVERT(datetime,CONVERT(nvarchar,GETDATE(),111),111),'001',1,1,2,2,19720808,'ﾔﾏﾀﾞ ﾊﾅｺ','山田　花子','中央町1-1',5001);
INSERT INTO [選挙人台帳] ([個人番号],[名簿区分],[執行日],[投票区コード],[簿冊番号],[頁番号],[行番号],[性別],[生年月日],[カナ氏名],[漢字氏名],[現住所１],[世帯コード]) VALUES (1003,'0',CONVERT(datetime,CONVERT(nvarchar,GETDATE(),111),111),'001',1,2,1,1,19800101,'ｽｽﾞｷ ｲﾁﾛｳ','鈴木　一郎','中央町2-1',5002);
INSERT INTO [選挙人台帳] ([個人番号],[名簿区分],[執行日],[投票区コード],[簿冊番号],[頁番号],[行番号],[性別],[生年月日],[カナ氏名],[漢字氏名],[現住所１],[世帯コード]) VALUES (1004,'0',CONVERT(datetime,CONVERT(nvarchar,GETDATE(),111),111),'002',2,1,1,1,19800101,'ｽｽﾞｷ ｲﾁﾛｳ','鈴木　一朗','南町3-1',5003);
INSERT INTO [選挙人台帳] ([個人番号],[名簿区分],[執行日],[投票区コード],[簿冊番号],[頁番号],[行番号],[性別],[生年月日],[カナ氏名],[漢字氏名],[現住所１],[世帯コード],[メモ]) VALUES (1005,'0',CONVERT(datetime,CONVERT(nvarchar,GETDATE(),111),111),'001',1,3,1,2,19651212,'ｻﾄｳ ﾐﾁｺ','佐藤　道子','中央町4-1',5004,'車椅子で来場されます');
INSERT INTO [投票情報] ([個人番号],[名簿区分],[執行日],[選挙ID],[処理ID],[受付区分],[投票状態],[投票方法],[投票日],[投票場所],[投票結果],[投票処理日時],[UpdateTime],[UpdateUser]) VALUES (1002,'0',CONVERT(datetime,CONVERT(nvarchar,GETDATE(),111),111),1,0,'02','7','1',CONVERT(datetime,CONVERT(nvarchar,GETDATE(),111),111),'001','1',GETDATE(),GETDATE(),'user1');
