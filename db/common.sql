-- Common database (appSetting DB_COMMON), after db/sencom.sql. Plain T-SQL that SQL Server and
-- SQLite both accept.
-- Elections: one register database <DB_ELECTOR><j_renban> per row; j_del '1' = deleted.
CREATE TABLE E_SENJYO (
    j_renban int NOT NULL PRIMARY KEY,
    j_tday char(8) NOT NULL,
    j_del char(1) NULL
);

-- Inspection applications: s_houcd 1 inspection, 2 personal, 3 sampling.
CREATE TABLE E_SENSIN (
    s_sday varchar(8) NOT NULL,
    s_renban int NOT NULL,
    s_houcd int NOT NULL,
    PRIMARY KEY (s_sday, s_renban)
);

-- Areas of an application: h_hannikbn 1 ward (投票区), 2 town (町丁目); h_hannicd numeric text.
CREATE TABLE E_SENHAN (
    h_sday varchar(8) NOT NULL,
    h_renban int NOT NULL,
    h_hannikbn varchar(1) NOT NULL,
    h_hannicd varchar(6) NOT NULL,
    PRIMARY KEY (h_sday, h_renban, h_hannikbn, h_hannicd)
);

-- Session log: inserted at sign-in (l_erenban = inspection count), l_etim written at the end.
-- No primary key: two sign-ins at the same moment could compute the same l_erenban.
CREATE TABLE E_SENLOG (
    l_sday varchar(8) NOT NULL,
    l_renban int NOT NULL,
    l_erenban int NOT NULL,
    l_userid varchar(10) NULL,
    l_sdate char(8) NULL,
    l_stim char(4) NULL,
    l_etim char(4) NULL
);

-- List layout: one row per cell (l_row, l_col); l_itemna is the data column bound there.
CREATE TABLE E_SENLAY (
    l_itemcd varchar(4) NOT NULL,
    l_itemna nvarchar(20) NOT NULL,
    l_itemdna nvarchar(20) NULL,
    l_col int NOT NULL,
    l_row int NOT NULL,
    l_haba int NOT NULL,
    l_takasa int NULL,
    l_fsize int NOT NULL,
    l_bold char(1) NOT NULL,
    l_font nvarchar(40) NULL,
    l_align char(1) NOT NULL,
    PRIMARY KEY (l_row, l_col)
);
