-- Data of the settings tests: a second area, a place of both areas and one of the whole city (全市 '*').
INSERT INTO [SENCOM] ([c_id],[c_key],[c_skey],[c_data]) VALUES ('W8','2','02','南エリア');
INSERT INTO [SENCOM] ([c_id],[c_key],[c_skey],[c_data],[c_ad1]) VALUES ('W8','1','000','全投票所','*');
INSERT INTO [SENCOM] ([c_id],[c_key],[c_skey],[c_data],[c_ad1]) VALUES ('W8','1','002','第二投票所','01,02');
