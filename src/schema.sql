-- PostgreSQL schema of the tables the program reads; it stands in for the programs' SQL Server
-- databases (payroll: SF001, SF010, SF200, SF600; common: KF15, KF22, KF23), all in schema dbo.
CREATE SCHEMA IF NOT EXISTS dbo;

-- 処理年月 (yyyymm) of each processing month
CREATE TABLE dbo.SF001 (
    会社コード integer NOT NULL PRIMARY KEY,
    年月1 integer, 年月2 integer, 年月3 integer, 年月4 integer, 年月5 integer, 年月6 integer,
    年月7 integer, 年月8 integer, 年月9 integer, 年月10 integer, 年月11 integer, 年月12 integer
);

-- 会社 per processing month; dates are yyyymmdd, 時間換算区分 0: h:mm, 1: hours with decimals
CREATE TABLE dbo.SF010 (
    会社コード integer NOT NULL,
    処理月数 integer NOT NULL,
    会社名 varchar(60),
    作業日報期間開始 integer,
    作業日報期間終了 integer,
    時間換算区分 integer,
    PRIMARY KEY (会社コード, 処理月数)
);

-- 社員 per processing month; 就労状況 2: retired
CREATE TABLE dbo.SF200 (
    会社コード integer NOT NULL,
    処理月数 integer NOT NULL,
    社員コード integer NOT NULL,
    社員名 varchar(40),
    就労状況 integer,
    PRIMARY KEY (会社コード, 処理月数, 社員コード)
);

-- 作業日報; times in minutes, 作業日付 yyyymmdd
CREATE TABLE dbo.SF600 (
    会社コード integer NOT NULL,
    処理月数 integer NOT NULL,
    データNo integer NOT NULL,
    社員NO integer NOT NULL,
    作業日付 integer NOT NULL,
    工事コード integer NOT NULL DEFAULT 0,
    工種コード integer NOT NULL DEFAULT 0,
    品名コード varchar(10),
    基準内 integer,
    時間外時間 integer,
    内深夜時間 integer,
    休日区分 integer,
    入力区分 integer,
    削除ＦＬＧ integer,
    備考 varchar(100),
    PRIMARY KEY (会社コード, 処理月数, データNo)
);

-- 工事
CREATE TABLE dbo.KF22 (
    工事コード integer NOT NULL PRIMARY KEY,
    工事名 varchar(60)
);

-- 品名摘要; データ区分 10: 職種
CREATE TABLE dbo.KF15 (
    データ区分 integer NOT NULL,
    品名摘要コード varchar(10) NOT NULL,
    品名摘要 varchar(40),
    PRIMARY KEY (データ区分, 品名摘要コード)
);

-- 工事の工種; a row whose 品名コード is a blank names the 工種
CREATE TABLE dbo.KF23 (
    工事コード integer NOT NULL,
    工種コード integer NOT NULL,
    品名コード varchar(10) NOT NULL,
    略名称 varchar(40)
);
