-- Code master and its views, in every database (common and register). Plain T-SQL that SQL Server
-- and SQLite both accept; batches are split at GO lines, each CREATE VIEW in its own batch.
-- SENCOM: code master (c_hd '50'). c_id '38' eras (c_key '1'..'5', c_sdata first day, c_ssdata letter),
-- c_id '14' c_key '12' direct-search flag (c_sb1 '1' = on). The vSENCOM_* views pick one c_id each:
-- 01 性別, 02 続柄, 03 選挙人属性, 04 町丁目, 05 投票区, 06 異動事由 (c_sb1 = priority), 90 詳細設定 (c_sb1 = value).
-- vSENCOM_町丁目 / 投票区 expose c_hd, always '50', so the code's "WHERE [c_hd] IS NULL" yields no rows.
CREATE TABLE SENCOM (
    c_hd varchar(2) NOT NULL,
    c_id varchar(2) NOT NULL,
    c_key varchar(10) NOT NULL,
    c_data nvarchar(100) NULL,
    c_sb1 nvarchar(260) NULL,
    c_sdata nvarchar(60) NULL,
    c_ssdata nvarchar(60) NULL,
    PRIMARY KEY (c_hd, c_id, c_key)
);

GO
CREATE VIEW vSENCOM_詳細設定 AS SELECT c_key, c_sb1 FROM SENCOM WHERE c_hd = '50' AND c_id = '90';
GO
CREATE VIEW vSENCOM_異動事由 AS SELECT c_key, c_data, c_sb1 FROM SENCOM WHERE c_hd = '50' AND c_id = '06';
GO
CREATE VIEW vSENCOM_性別 AS SELECT c_key, c_data FROM SENCOM WHERE c_hd = '50' AND c_id = '01';
GO
CREATE VIEW vSENCOM_続柄 AS SELECT c_key, c_data FROM SENCOM WHERE c_hd = '50' AND c_id = '02';
GO
CREATE VIEW vSENCOM_選挙人属性 AS SELECT c_key, c_data FROM SENCOM WHERE c_hd = '50' AND c_id = '03';
GO
CREATE VIEW vSENCOM_町丁目 AS SELECT c_hd, c_key, c_data FROM SENCOM WHERE c_hd = '50' AND c_id = '04';
GO
CREATE VIEW vSENCOM_投票区 AS SELECT c_hd, c_key, c_data FROM SENCOM WHERE c_hd = '50' AND c_id = '05';
