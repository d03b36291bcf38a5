-- Sample data for the common database (after db/common.sql).
-- SENCOM: the municipality's code master, the same rows in every database.
INSERT INTO SENCOM (c_hd, c_id, c_key, c_data, c_sb1, c_sdata, c_ssdata) VALUES
('50','38','1','明治',NULL,'1868/01/25','M'),
('50','38','2','大正',NULL,'1912/07/30','T'),
('50','38','3','昭和',NULL,'1926/12/25','S'),
('50','38','4','平成',NULL,'1989/01/08','H'),
('50','38','5','令和',NULL,'2019/05/01','R'),
('50','14','12','区選択後の直接検索','1',NULL,NULL),
('50','90','01','DVの表示','0',NULL,NULL),
('50','90','02','十一条の表示','2',NULL,NULL),
('50','90','03','抹消者の表示','1',NULL,NULL),
('50','90','04','転出者の表示','1',NULL,NULL),
('50','90','11','閲覧最大頁数','0',NULL,NULL),
('50','90','41','ログファイル出力先',NULL,NULL,NULL),
('50','90','43','公開ファイル出力先','output',NULL,NULL),
('50','90','71','日付書式','1',NULL,NULL),
('50','90','81','検索使用簿冊番号','1',NULL,NULL),
('50','90','82','検索使用町丁目','1',NULL,NULL),
('50','90','83','検索使用枝番','1',NULL,NULL),
('50','01','1','男',NULL,NULL,NULL),
('50','01','2','女',NULL,NULL,NULL),
('50','02','0001','世帯主',NULL,NULL,NULL),
('50','02','0002','妻',NULL,NULL,NULL),
('50','02','0003','夫',NULL,NULL,NULL),
('50','02','0004','子',NULL,NULL,NULL),
('50','02','0005','父',NULL,NULL,NULL),
('50','02','0006','母',NULL,NULL,NULL),
('50','02','0007','孫',NULL,NULL,NULL),
('50','02','0008','同居人',NULL,NULL,NULL),
('50','03','1','登録者',NULL,NULL,NULL),
('50','03','2','表示者',NULL,NULL,NULL),
('50','03','3','抹消者',NULL,NULL,NULL),
('50','03','4','失権者',NULL,NULL,NULL),
('50','04','000101','本町一丁目',NULL,NULL,NULL),
('50','04','000102','本町二丁目',NULL,NULL,NULL),
('50','04','000201','中央一丁目',NULL,NULL,NULL),
('50','04','000202','中央二丁目',NULL,NULL,NULL),
('50','04','000301','桜町',NULL,NULL,NULL),
('50','04','000401','緑町',NULL,NULL,NULL),
('50','04','000501','旭町',NULL,NULL,NULL),
('50','05','01','第一投票区',NULL,NULL,NULL),
('50','05','02','第二投票区',NULL,NULL,NULL),
('50','05','03','第三投票区',NULL,NULL,NULL),
('50','05','04','第四投票区',NULL,NULL,NULL),
('50','06','41','死亡','01',NULL,NULL),
('50','06','42','国籍喪失','02',NULL,NULL),
('50','06','43','失踪宣告','03',NULL,NULL),
('50','06','31','誤載','04',NULL,NULL),
('50','06','33','四ヶ月抹消','05',NULL,NULL),
('50','06','35','在外移転','06',NULL,NULL),
('50','06','11','国外転出','07',NULL,NULL),
('50','06','12','県外転出','08',NULL,NULL),
('50','06','13','県内転出','09',NULL,NULL),
('50','06','21','十一条','10',NULL,NULL);

-- Elections: 1 = 2024-07-07 (database ELECTOR1), 2 = 2025-07-20 (database ELECTOR2).
INSERT INTO E_SENJYO (j_renban, j_tday, j_del) VALUES
(1,'20240707','0'),
(2,'20250720',NULL);

-- Applications of 2026-12-01: 1 inspection (wards 01-02), 2 personal, 3 sampling (wards 01-03),
-- 4 inspection by town (000102 本町二丁目, 000201 中央一丁目).
INSERT INTO E_SENSIN (s_sday, s_renban, s_houcd) VALUES
('20261201',1,1),
('20261201',2,2),
('20261201',3,3),
('20261201',4,1);

INSERT INTO E_SENHAN (h_sday, h_renban, h_hannikbn, h_hannicd) VALUES
('20261201',1,'1','01'),
('20261201',1,'1','02'),
('20261201',3,'1','01'),
('20261201',3,'1','02'),
('20261201',3,'1','03'),
('20261201',4,'2','000102'),
('20261201',4,'2','000201');

-- List layout: two header rows, seven columns; 行番号 alone in column 1 on row 1.
INSERT INTO E_SENLAY (l_itemcd, l_itemna, l_itemdna, l_col, l_row, l_haba, l_takasa, l_fsize, l_bold, l_font, l_align) VALUES
('1','行番号','行',1,1,60,20,10,'0','MS Gothic','2'),
('101','カナ氏名','カナ氏名',2,1,190,20,10,'0','MS Gothic','1'),
('102','漢字氏名','氏名',2,2,190,20,12,'1','MS Gothic','1'),
('103','性別','性別',3,1,40,20,10,'0','MS Gothic','0'),
('105','年齢','年齢',3,2,40,20,10,'0','MS Gothic','2'),
('104','生年月日','生年月日',4,1,100,20,10,'0','MS Gothic','0'),
('203','続柄','続柄',4,2,100,20,10,'0','MS Gothic','0'),
('301','町丁目','町丁目',5,1,110,20,10,'0','MS Gothic','1'),
('401','属性','属性',5,2,110,20,10,'0','MS Gothic','1'),
('302','現住所１','住所',6,1,260,20,10,'0','MS Gothic','1'),
('303','現住所２','方書',6,2,260,20,10,'0','MS Gothic','1'),
('501','異動日','異動日',7,1,100,20,10,'0','MS Gothic','0'),
('502','異動事由','異動事由',7,2,100,20,10,'0','MS Gothic','1');
