-- Sample data for the common database (after db/common.sql).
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
