-- Register database of one election (appSetting DB_ELECTOR + E_SENJYO.j_renban, e.g. ELECTOR1),
-- after db/sencom.sql. Plain T-SQL that SQL Server and SQLite both accept; batches are split at GO lines.
-- Electors. Code columns are numeric text of one fixed width each (the code reads the width with LEN):
-- d_gjcd 5, d_tou 2, d_bo 2, d_pj 3, d_gyo 3, d_maticd 6, d_gad_banti 4, d_gad_gou 3, d_gad_edaban 3,
-- d_kojin 11, d_setai 10, d_zokugaracd 4, d_zok 1, d_sex 1; dates yyyyMMdd; reasons 2 digits.
-- d_kana half-width kana 'ｾｲ ﾒｲ', d_kanasei its 清音 form (no ﾞ ﾟ ｰ, small kana made large).
CREATE TABLE E_SENDAI (
    d_gjcd varchar(5) NULL,
    d_tou varchar(2) NOT NULL,
    d_bo varchar(2) NOT NULL,
    d_pj varchar(3) NOT NULL,
    d_gyo varchar(3) NOT NULL,
    d_maticd varchar(6) NULL,
    d_gad_banti varchar(4) NULL,
    d_gad_gou varchar(3) NULL,
    d_gad_edaban varchar(3) NULL,
    d_kana nvarchar(60) NULL,
    d_kanasei nvarchar(60) NULL,
    d_kanji nvarchar(60) NULL,
    d_sex varchar(1) NULL,
    d_bday varchar(8) NULL,
    d_kojin varchar(11) NULL,
    d_setai varchar(10) NULL,
    d_zokugaracd varchar(4) NULL,
    d_zok varchar(1) NULL,
    d_gad1 nvarchar(100) NULL,
    d_gad2 nvarchar(100) NULL,
    d_outmday varchar(8) NULL,
    d_smday1 varchar(8) NULL,
    d_smday2 varchar(8) NULL,
    d_jmday varchar(8) NULL,
    d_outjiu varchar(2) NULL,
    d_sjiu1 varchar(2) NULL,
    d_sjiu2 varchar(2) NULL,
    d_jjiu varchar(2) NULL,
    d_mjcd varchar(5) NULL,
    d_mad1 nvarchar(100) NULL,
    d_mad2 nvarchar(100) NULL,
    d_dv varchar(1) NULL,
    d_syokai varchar(1) NULL,
    PRIMARY KEY (d_tou, d_bo, d_pj, d_gyo)
);
GO
-- E_ELNOLIO is read with the same columns as E_SENDAI.
CREATE VIEW E_ELNOLIO AS SELECT * FROM E_SENDAI;
