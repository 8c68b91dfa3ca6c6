-- Database schema and first-start data of the Mirenia election office program (SQL Server T-SQL).
-- Column types follow how the Visual Basic code reads each column (Field(Of Byte) = tinyint,
-- Field(Of Short) = smallint, ...). The SQL Server stand-in (stubs/SqlServer) applies this script
-- to a new database file.

-- ===== Settings and masters =====
CREATE TABLE [SENCOM] (
    [c_id] nvarchar(2) NOT NULL,
    [c_key] nvarchar(20) NOT NULL,
    [c_skey] nvarchar(20) NOT NULL,
    [c_data] nvarchar(255) NULL,
    [c_wk] nvarchar(255) NULL,
    [c_swk] nvarchar(255) NULL,
    [c_ad] nvarchar(255) NULL,
    [c_seki] nvarchar(255) NULL,
    [c_scd] nvarchar(255) NULL,
    [c_ad1] nvarchar(255) NULL,
    [c_ad2] nvarchar(255) NULL,
    PRIMARY KEY ([c_id], [c_key], [c_skey])
);

CREATE TABLE [汎用マスタ] (
    [ID] nvarchar(5) NOT NULL,
    [設定端末] nvarchar(50) NULL,
    [CodeI] tinyint NULL,
    [CodeS] nvarchar(50) NULL,
    [DataI] smallint NULL,
    [DataS] nvarchar(255) NULL,
    [DataD] datetime NULL,
    [UpdateTime] datetime NULL,
    [UpdateUser] nvarchar(20) NULL
);

-- SENCOM-shaped masters. Nothing in the code names the SENCOM c_id they would be views over, so they are tables.
CREATE TABLE [和暦マスタ] (
    [c_key] nvarchar(20) NOT NULL PRIMARY KEY,
    [c_skey] nvarchar(20) NULL,
    [c_data] nvarchar(255) NULL,
    [c_wk] nvarchar(255) NULL,
    [c_swk] nvarchar(255) NULL,
    [c_ad] nvarchar(255) NULL,
    [c_seki] nvarchar(255) NULL,
    [c_scd] nvarchar(255) NULL,
    [c_ad1] nvarchar(255) NULL,
    [c_ad2] nvarchar(255) NULL
);

CREATE TABLE [選挙種別マスタ] (
    [c_key] nvarchar(20) NOT NULL PRIMARY KEY,
    [c_skey] nvarchar(20) NULL,
    [c_data] nvarchar(255) NULL,
    [c_wk] nvarchar(255) NULL,
    [c_swk] nvarchar(255) NULL,
    [c_ad] nvarchar(255) NULL,
    [c_seki] nvarchar(255) NULL,
    [c_scd] nvarchar(255) NULL,
    [c_ad1] nvarchar(255) NULL,
    [c_ad2] nvarchar(255) NULL
);

CREATE TABLE [選挙区分マスタ] (
    [c_key] nvarchar(20) NOT NULL PRIMARY KEY,
    [c_skey] nvarchar(20) NULL,
    [c_data] nvarchar(255) NULL,
    [c_wk] nvarchar(255) NULL,
    [c_swk] nvarchar(255) NULL,
    [c_ad] nvarchar(255) NULL,
    [c_seki] nvarchar(255) NULL,
    [c_scd] nvarchar(255) NULL,
    [c_ad1] nvarchar(255) NULL,
    [c_ad2] nvarchar(255) NULL
);

CREATE TABLE [名簿区分マスタ] (
    [c_key] nvarchar(20) NOT NULL PRIMARY KEY,
    [c_skey] nvarchar(20) NULL,
    [c_data] nvarchar(255) NULL,
    [c_wk] nvarchar(255) NULL,
    [c_swk] nvarchar(255) NULL,
    [c_ad] nvarchar(255) NULL,
    [c_seki] nvarchar(255) NULL,
    [c_scd] nvarchar(255) NULL,
    [c_ad1] nvarchar(255) NULL,
    [c_ad2] nvarchar(255) NULL
);

CREATE TABLE [町丁目マスタ] (
    [c_key] nvarchar(20) NOT NULL PRIMARY KEY,
    [c_skey] nvarchar(20) NULL,
    [c_data] nvarchar(255) NULL,
    [c_wk] nvarchar(255) NULL,
    [c_swk] nvarchar(255) NULL,
    [c_ad] nvarchar(255) NULL,
    [c_seki] nvarchar(255) NULL,
    [c_scd] nvarchar(255) NULL,
    [c_ad1] nvarchar(255) NULL,
    [c_ad2] nvarchar(255) NULL
);

-- Masters shaped like 汎用マスタ (read by MessageSetting.8 and FormBasisContents).
CREATE TABLE [異動事由一般マスタ] (
    [ID] nvarchar(5) NULL,
    [設定端末] nvarchar(50) NULL,
    [CodeI] tinyint NULL,
    [CodeS] nvarchar(50) NULL,
    [DataI] smallint NULL,
    [DataS] nvarchar(255) NULL,
    [DataD] datetime NULL,
    [UpdateTime] datetime NULL,
    [UpdateUser] nvarchar(20) NULL
);

CREATE TABLE [バーコード設計マスタ] (
    [ID] nvarchar(5) NULL,
    [設定端末] nvarchar(50) NULL,
    [CodeI] tinyint NULL,
    [CodeS] nvarchar(50) NULL,
    [DataI] smallint NULL,
    [DataS] nvarchar(255) NULL,
    [DataD] datetime NULL,
    [UpdateTime] datetime NULL,
    [UpdateUser] nvarchar(20) NULL
);

CREATE TABLE [ホスト変換名簿区分マスタ] (
    [ID] nvarchar(5) NULL,
    [設定端末] nvarchar(50) NULL,
    [CodeI] tinyint NULL,
    [CodeS] nvarchar(50) NULL,
    [DataI] smallint NULL,
    [DataS] nvarchar(255) NULL,
    [DataD] datetime NULL,
    [UpdateTime] datetime NULL,
    [UpdateUser] nvarchar(20) NULL
);

CREATE TABLE [ken_add2] (
    [h1] nvarchar(6) NOT NULL PRIMARY KEY,
    [h2] nvarchar(10) NULL,
    [h3] nvarchar(40) NULL
);

CREATE TABLE [メッセージマスタ] (
    [ID] smallint NOT NULL,
    [画面種別] tinyint NOT NULL,
    [表示状態] tinyint NULL,
    [メッセージ] nvarchar(255) NOT NULL,
    [アイコン種別] tinyint NULL,
    [アイコンファイルパス] nvarchar(255) NULL,
    [フラッシュ回数] tinyint NULL,
    [フラッシュ間隔] tinyint NULL,
    [フラッシュ色1] int NULL,
    [フラッシュ色2] int NULL,
    [音声種別] tinyint NULL,
    [音声ファイルパス] nvarchar(255) NULL,
    [ボックスタイトル] nvarchar(20) NULL,
    [ボックス背景色] int NULL,
    [ボックス文字色] int NULL,
    [UpdateTime] datetime NULL,
    [UpdateUser] nvarchar(20) NULL,
    PRIMARY KEY ([ID], [画面種別])
);

CREATE TABLE [選挙情報] (
    [ID] int NOT NULL PRIMARY KEY,
    [執行日] datetime NULL,
    [選挙種別] int NULL,
    [選挙正式名称] nvarchar(40) NULL,
    [選挙名称] nvarchar(40) NULL,
    [選挙略称] nvarchar(20) NULL,
    [公示告示日] datetime NULL,
    [在外交付開始日] datetime NULL,
    [交付開始日] datetime NULL,
    [交付終了日] datetime NULL,
    [受理開始日] datetime NULL,
    [期日前開始日] datetime NULL,
    [登録基準日] datetime NULL,
    [執行日満年齢] int NULL,
    [予備１] nvarchar(255) NULL,
    [予備２] nvarchar(255) NULL,
    [予備３] nvarchar(255) NULL,
    [UpdateTime] datetime NULL,
    [UpdateUser] nvarchar(20) NULL
);

-- ===== Accounts, locks, operation log =====
CREATE TABLE [ユーザー情報] (
    [ID] nvarchar(20) NOT NULL PRIMARY KEY,
    [パスワード] nvarchar(20) NOT NULL,
    [担当者コード] nvarchar(20) NULL,
    [担当者名] nvarchar(40) NULL,
    [組織コード] nvarchar(20) NULL,
    [組織名] nvarchar(40) NULL,
    [役職コード] nvarchar(20) NULL,
    [役職名] nvarchar(40) NULL,
    [グループ] nvarchar(20) NOT NULL
);

-- The R* columns: 0 = no restriction. The integer ones are read with CType(..., Integer),
-- the others with CType(..., Boolean) (UserAccount.setRestrictValues).
CREATE TABLE [グループ情報] (
    [グループ] nvarchar(20) NOT NULL PRIMARY KEY,
    [レベル] tinyint NOT NULL,
    [R期日前受付] tinyint NOT NULL DEFAULT 0,
    [R期日前代理登録] tinyint NOT NULL DEFAULT 0,
    [R期日前入場券再発行] tinyint NOT NULL DEFAULT 0,
    [R期日前返票] tinyint NOT NULL DEFAULT 0,
    [R期日前投票状況] tinyint NOT NULL DEFAULT 0,
    [R期日前日別集計総括表] tinyint NOT NULL DEFAULT 0,
    [R当日投票受付] tinyint NOT NULL DEFAULT 0,
    [R当日代理登録] tinyint NOT NULL DEFAULT 0,
    [R当日入場券再発行] tinyint NOT NULL DEFAULT 0,
    [R当日返票] tinyint NOT NULL DEFAULT 0,
    [R入場券返戻] tinyint NOT NULL DEFAULT 0,
    [R入場券返戻世帯] tinyint NOT NULL DEFAULT 0,
    [R入場券返戻一括] tinyint NOT NULL DEFAULT 0,
    [R不在受付] tinyint NOT NULL DEFAULT 0,
    [R不在交付滞在地] tinyint NOT NULL DEFAULT 0,
    [R不在交付施設] tinyint NOT NULL DEFAULT 0,
    [R不在交付施設一括] tinyint NOT NULL DEFAULT 0,
    [R不在交付郵便] tinyint NOT NULL DEFAULT 0,
    [R不在交付船員（登録地）] tinyint NOT NULL DEFAULT 0,
    [R不在交付船員（指定港）] tinyint NOT NULL DEFAULT 0,
    [R不在交付国外] tinyint NOT NULL DEFAULT 0,
    [R不在一般受理] tinyint NOT NULL DEFAULT 0,
    [R不在受理施設一括] tinyint NOT NULL DEFAULT 0,
    [R不在受理船員（指定港）] tinyint NOT NULL DEFAULT 0,
    [R不在受理船員（洋上）] tinyint NOT NULL DEFAULT 0,
    [R不在受理南極] tinyint NOT NULL DEFAULT 0,
    [R不在返票] tinyint NOT NULL DEFAULT 0,
    [R情報修正] bit NOT NULL DEFAULT 0,
    [Rマスタ登録] bit NOT NULL DEFAULT 0,
    [Rホスト連携] bit NOT NULL DEFAULT 0,
    [Rサーバー管理] bit NOT NULL DEFAULT 0,
    [R帳票] tinyint NOT NULL DEFAULT 0,
    [Rバーコード設計] bit NOT NULL DEFAULT 0,
    [Rラベル設計] bit NOT NULL DEFAULT 0,
    [Rメッセージ設定] bit NOT NULL DEFAULT 0,
    [R受付画面制御] bit NOT NULL DEFAULT 0,
    [Rアカウント設定] bit NOT NULL DEFAULT 0,
    [R動作区分] bit NOT NULL DEFAULT 0,
    [R詳細設定] bit NOT NULL DEFAULT 0,
    [R端末情報登録] bit NOT NULL DEFAULT 0,
    [R不在交付特例郵便] tinyint NOT NULL DEFAULT 0,
    [Rメモ] bit NOT NULL DEFAULT 0,
    [R不在交付滞在地一括] tinyint NOT NULL DEFAULT 0
);

CREATE TABLE [Exclusion] (
    [e_hd] varchar(2) NULL,
    [e_mcn] varchar(50) NULL,
    [e_kojin] varchar(20) NULL,
    [e_sys] varchar(50) NULL,
    [e_uid] varchar(20) NULL,
    [e_day] varchar(14) NULL,
    [e_id] varchar(20) NULL,
    [e_kbn] varchar(10) NULL,
    [e_yobi1] varchar(50) NULL,
    [e_yobi2] varchar(50) NULL,
    [e_yobi3] varchar(50) NULL,
    [e_yobi4] varchar(50) NULL,
    [e_yobi5] varchar(50) NULL
);

CREATE TABLE [senacclog] (
    [a_hd] varchar(2) NOT NULL,
    [a_frm] varchar(20) NOT NULL,
    [a_day] varchar(8) NOT NULL,
    [a_time] varchar(6) NOT NULL,
    [a_jcd] varchar(20) NOT NULL,
    [a_mcn] varchar(20) NOT NULL,
    [a_sqn] int NOT NULL,
    [a_kojin] varchar(20) NULL,
    [a_kana] nvarchar(100) NULL,
    [a_kanji] nvarchar(100) NULL,
    [a_Gad] nvarchar(255) NULL,
    [a_sex] varchar(10) NULL,
    [a_bday] varchar(20) NULL,
    [a_frmnm] nvarchar(100) NULL,
    [a_tbl] nvarchar(100) NULL,
    [a_tblnm] nvarchar(100) NULL,
    [a_fld] nvarchar(100) NULL,
    [a_fldname] nvarchar(100) NULL,
    [a_val] nvarchar(255) NULL,
    [a_operation] nvarchar(50) NULL,
    [a_process] nvarchar(max) NULL,
    [a_query] nvarchar(max) NULL,
    [a_rptpath] nvarchar(255) NULL,
    [a_rptno] nvarchar(50) NULL,
    [a_yobi1] nvarchar(255) NULL,
    [a_yobi2] nvarchar(255) NULL,
    [a_yobi3] nvarchar(255) NULL,
    [a_yobi4] nvarchar(255) NULL,
    [a_yobi5] nvarchar(255) NULL,
    PRIMARY KEY ([a_day], [a_time], [a_mcn], [a_jcd], [a_sqn], [a_hd], [a_frm])
);

-- ===== Link-data import: work tables (BULK INSERT targets, one text column per CSV field) =====

-- fmtSenkyo.xml
CREATE TABLE [_di_選挙マスタ] (
    [rownum] int IDENTITY(1,1),
    [市区町村コード] nvarchar(255) NULL,
    [選挙投票コード] nvarchar(255) NULL,
    [最新フラグ] nvarchar(255) NULL,
    [選挙投票名称] nvarchar(255) NULL,
    [選挙種別] nvarchar(255) NULL,
    [公示告示日] nvarchar(255) NULL,
    [投票日] nvarchar(255) NULL,
    [名簿登録基準日] nvarchar(255) NULL,
    [住民基本台帳登録処理年月日] nvarchar(255) NULL,
    [移替停止日] nvarchar(255) NULL,
    [期日前投票開始年月日] nvarchar(255) NULL,
    [不在者投票交付開始年月日] nvarchar(255) NULL,
    [不在者投票交付終了年月日] nvarchar(255) NULL,
    [郵便等投票請求期限] nvarchar(255) NULL,
    [在外選挙交付開始年月日] nvarchar(255) NULL,
    [不在者投票受理開始年月日] nvarchar(255) NULL,
    [住民投票_署名簿審査日] nvarchar(255) NULL,
    [削除フラグ] nvarchar(255) NULL,
    [操作者ID] nvarchar(255) NULL,
    [操作年月日] nvarchar(255) NULL,
    [操作時刻] nvarchar(255) NULL
);

-- fmtTohyoku.xml
CREATE TABLE [_di_投票区マスタ] (
    [rownum] int IDENTITY(1,1),
    [市区町村コード] nvarchar(255) NULL,
    [投票区コード] nvarchar(255) NULL,
    [最新フラグ] nvarchar(255) NULL,
    [指定都市_行政区等コード] nvarchar(255) NULL,
    [選挙区コード] nvarchar(255) NULL,
    [投票区名] nvarchar(255) NULL,
    [削除フラグ] nvarchar(255) NULL,
    [操作者ID] nvarchar(255) NULL,
    [操作年月日] nvarchar(255) NULL,
    [操作時刻] nvarchar(255) NULL
);

-- fmtTohyojo.xml
CREATE TABLE [_di_投票所マスタ] (
    [rownum] int IDENTITY(1,1),
    [市区町村コード] nvarchar(255) NULL,
    [投票区コード] nvarchar(255) NULL,
    [投票所コード] nvarchar(255) NULL,
    [最新フラグ] nvarchar(255) NULL,
    [指定都市_行政区等コード] nvarchar(255) NULL,
    [投票所名] nvarchar(255) NULL,
    [期日前投票所フラグ] nvarchar(255) NULL,
    [共通投票所フラグ] nvarchar(255) NULL,
    [投票所住所_市区町村コード] nvarchar(255) NULL,
    [投票所住所_町字コード] nvarchar(255) NULL,
    [投票所住所_都道府県] nvarchar(255) NULL,
    [投票所住所_市区郡町村名] nvarchar(255) NULL,
    [投票所住所_町字] nvarchar(255) NULL,
    [投票所住所_番地号表記] nvarchar(255) NULL,
    [投票所住所_方書] nvarchar(255) NULL,
    [投票所電話番号] nvarchar(255) NULL,
    [投票所案内図データ] nvarchar(max) NULL,
    [投票所案内図データ_イメージデータパス] nvarchar(255) NULL,
    [投票開始時刻] nvarchar(255) NULL,
    [投票終了時刻] nvarchar(255) NULL,
    [指定投票区] nvarchar(255) NULL,
    [繰上投票_該当有無] nvarchar(255) NULL,
    [繰上投票_投票日] nvarchar(255) NULL,
    [削除フラグ] nvarchar(255) NULL,
    [操作者ID] nvarchar(255) NULL,
    [操作年月日] nvarchar(255) NULL,
    [操作時刻] nvarchar(255) NULL
);

-- fmt006o004.xml
CREATE TABLE [_di_選挙人名簿情報] (
    [rownum] int IDENTITY(1,1),
    [市区町村コード] nvarchar(255) NULL,
    [選挙区コード] nvarchar(255) NULL,
    [投票区コード] nvarchar(255) NULL,
    [簿冊番号] nvarchar(255) NULL,
    [名簿頁番号] nvarchar(255) NULL,
    [名簿行番号] nvarchar(255) NULL,
    [選挙期日] nvarchar(255) NULL,
    [最新フラグ] nvarchar(255) NULL,
    [指定都市_行政区等コード] nvarchar(255) NULL,
    [選挙投票コード] nvarchar(255) NULL,
    [宛名番号] nvarchar(255) NULL,
    [名簿番号] nvarchar(255) NULL,
    [状態区分] nvarchar(255) NULL,
    [資格照合コード] nvarchar(255) NULL,
    [氏名] nvarchar(255) NULL,
    [氏_日本人] nvarchar(255) NULL,
    [名_日本人] nvarchar(255) NULL,
    [氏名_振り仮名] nvarchar(255) NULL,
    [氏_日本人_振り仮名] nvarchar(255) NULL,
    [名_日本人_振り仮名] nvarchar(255) NULL,
    [性別] nvarchar(255) NULL,
    [性別表記] nvarchar(255) NULL,
    [生年月日_元号] nvarchar(255) NULL,
    [生年月日] nvarchar(255) NULL,
    [生年月日_不詳フラグ] nvarchar(255) NULL,
    [生年月日_不詳表記] nvarchar(255) NULL,
    [住所_市区町村コード] nvarchar(255) NULL,
    [住所_町字コード] nvarchar(255) NULL,
    [住所_都道府県] nvarchar(255) NULL,
    [住所_市区郡町村名] nvarchar(255) NULL,
    [住所_町字] nvarchar(255) NULL,
    [住所_番地号表記] nvarchar(255) NULL,
    [住所_方書コード] nvarchar(255) NULL,
    [住所_方書] nvarchar(255) NULL,
    [住所_方書_フリガナ] nvarchar(255) NULL,
    [住所_郵便番号] nvarchar(255) NULL,
    [登録日] nvarchar(255) NULL,
    [異動年月日] nvarchar(255) NULL,
    [異動年月日_不詳フラグ] nvarchar(255) NULL,
    [異動年月日_不詳表記] nvarchar(255) NULL,
    [異動届出年月日] nvarchar(255) NULL,
    [異動事由] nvarchar(255) NULL,
    [選挙人名簿異動事由] nvarchar(255) NULL,
    [選挙人名簿異動年月日] nvarchar(255) NULL,
    [転出先住所_確定_市区町村コード] nvarchar(255) NULL,
    [転出先住所_確定_町字コード] nvarchar(255) NULL,
    [転出先住所_確定_都道府県] nvarchar(255) NULL,
    [転出先住所_確定_市区郡町村名] nvarchar(255) NULL,
    [転出先住所_確定_町字] nvarchar(255) NULL,
    [転出先住所_確定_番地号表記] nvarchar(255) NULL,
    [転出先住所_確定_方書] nvarchar(255) NULL,
    [転出先住所_確定_郵便番号] nvarchar(255) NULL,
    [二重登録通知_転入届出年月日] nvarchar(255) NULL,
    [二重登録通知_登録日_予定日] nvarchar(255) NULL,
    [二重登録通知_通知受領フラグ] nvarchar(255) NULL,
    [二重登録照会_移転先の名簿登録有無] nvarchar(255) NULL,
    [二重登録照会_転入届出年月日] nvarchar(255) NULL,
    [二重登録照会_登録日] nvarchar(255) NULL,
    [二重登録照会_備考] nvarchar(255) NULL,
    [支援措置期間中コード] nvarchar(255) NULL,
    [失権者フラグ] nvarchar(255) NULL,
    [復権予定日] nvarchar(255) NULL,
    [特定資格登録者] nvarchar(255) NULL,
    [交付日] nvarchar(255) NULL,
    [使用媒体コード] nvarchar(255) NULL,
    [削除フラグ] nvarchar(255) NULL,
    [操作者ID] nvarchar(255) NULL,
    [操作年月日] nvarchar(255) NULL,
    [操作時刻] nvarchar(255) NULL
);

-- fmtTohyo.xml
CREATE TABLE [_di_投票情報] (
    [rownum] int IDENTITY(1,1),
    [市区町村コード] nvarchar(255) NULL,
    [選挙区コード] nvarchar(255) NULL,
    [投票区コード] nvarchar(255) NULL,
    [簿冊番号] nvarchar(255) NULL,
    [名簿頁番号] nvarchar(255) NULL,
    [名簿行番号] nvarchar(255) NULL,
    [選挙期日] nvarchar(255) NULL,
    [選挙投票コード] nvarchar(255) NULL,
    [最新フラグ] nvarchar(255) NULL,
    [指定都市_行政区等コード] nvarchar(255) NULL,
    [資格照合コード] nvarchar(255) NULL,
    [投票状態] nvarchar(255) NULL,
    [投票所コード] nvarchar(255) NULL,
    [不在者投票_請求日] nvarchar(255) NULL,
    [不在者投票_請求方法] nvarchar(255) NULL,
    [不在者投票_交付日] nvarchar(255) NULL,
    [不在者投票_返還の有無] nvarchar(255) NULL,
    [不在者投票_受理日] nvarchar(255) NULL,
    [期日前投票_投票日] nvarchar(255) NULL,
    [削除フラグ] nvarchar(255) NULL,
    [操作者ID] nvarchar(255) NULL,
    [操作年月日] nvarchar(255) NULL,
    [操作時刻] nvarchar(255) NULL
);

-- ===== Link-data import: conversion tables =====
-- Filled by the 選挙マスタ import (C連携ツールデータm選挙.sql_insert_id, positional INSERT).
CREATE TABLE [_di_選挙ID変換] (
    [ID] int NOT NULL PRIMARY KEY,
    [名簿区分] tinyint NULL,
    [選挙投票コード] nvarchar(255) NULL,
    [投票日] nvarchar(255) NULL,
    [UpdateTime] datetime NULL,
    [UpdateUser] nvarchar(20) NULL
);

-- Standard code (CodeSTD) to program code (CodePKG). ID: DI006 状態区分, DI120 異動事由, DI005 名簿異動事由,
-- DI901 移転先名簿登録有無, DI902 失権者フラグ. 異動日ID: 1 異動年月日, 2 選挙人名簿異動年月日, 3 二重登録照会_登録日.
CREATE TABLE [_di_異動変換] (
    [ID] nvarchar(5) NOT NULL,
    [CodeSTD] nvarchar(10) NOT NULL,
    [CodePKG] nvarchar(10) NULL,
    [異動事由種別] tinyint NULL,
    [異動日ID] tinyint NULL,
    PRIMARY KEY ([ID], [CodeSTD])
);

-- ===== Link-data import: target tables (column order = the positional INSERTs) =====
CREATE TABLE [投票区情報] (
    [投票区コード] nvarchar(10) NOT NULL PRIMARY KEY,
    [投票区名] nvarchar(200) NULL,
    [投票所名] nvarchar(200) NULL,
    [開設時間帯] nvarchar(80) NULL,
    [住所] nvarchar(200) NULL,
    [電話番号] nvarchar(20) NULL,
    [FAX番号] nvarchar(20) NULL,
    [開票区コード] nvarchar(10) NULL,
    [指定投票区] nvarchar(1) NULL,
    [検索時背景色] int NULL,
    [UpdateTime] datetime NULL,
    [UpdateUser] nvarchar(20) NULL
);

CREATE TABLE [選挙人台帳] (
    [個人番号] bigint NOT NULL,
    [名簿区分] tinyint NULL,
    [執行日] datetime NULL,
    [投票区コード] nvarchar(10) NULL,
    [簿冊番号] int NULL,
    [頁番号] int NULL,
    [行番号] int NULL,
    [性別] tinyint NULL,
    [登録日] int NULL,
    [バーコード] nvarchar(30) NULL,
    [在外選挙人証番号] nvarchar(20) NULL,
    [在外選挙人証画像パス] nvarchar(255) NULL,
    [国籍区分] tinyint NULL,
    [町字コード] nvarchar(20) NULL,
    [世帯コード] nvarchar(20) NULL,
    [世帯主名] nvarchar(80) NULL,
    [続柄コード] nvarchar(10) NULL,
    [カナ氏名] nvarchar(80) NULL,
    [漢字氏名] nvarchar(80) NULL,
    [通称名] nvarchar(80) NULL,
    [通称名カナ] nvarchar(80) NULL,
    [生年月日] int NULL,
    [郵便番号] nvarchar(7) NULL,
    [現住所１] nvarchar(80) NULL,
    [現住所２] nvarchar(80) NULL,
    [転入届出日] int NULL,
    [転入日] int NULL,
    [前住所自治体コード] int NULL,
    [前住所郵便番号] nvarchar(7) NULL,
    [前住所１] nvarchar(80) NULL,
    [前住所２] nvarchar(80) NULL,
    [再転入回復日] int NULL,
    [転出先市区町村コード] int NULL,
    [転出先郵便番号] nvarchar(7) NULL,
    [転出先住所] nvarchar(80) NULL,
    [転出先方書] nvarchar(80) NULL,
    [特定資格登録者] tinyint NULL,
    [在宅代理補助者氏名] nvarchar(80) NULL,
    [メモ] nvarchar(255) NULL,
    [特定外字フラグ] tinyint NULL,
    [予備１] nvarchar(255) NULL,
    [予備２] nvarchar(255) NULL,
    [予備３] nvarchar(255) NULL,
    [予備４] nvarchar(255) NULL,
    [修正日] datetime NULL,
    [修正理由] nvarchar(255) NULL,
    [資格区分] tinyint NULL,
    [UpdateTime] datetime NULL,
    [UpdateUser] nvarchar(20) NULL,
    [清音カナ氏名] nvarchar(80) NULL
);

CREATE TABLE [選挙人異動情報] (
    [個人番号] bigint NOT NULL,
    [名簿区分] tinyint NULL,
    [執行日] datetime NULL,
    [異動事由種別] tinyint NULL,
    [異動事由コード] nvarchar(10) NULL,
    [異動届出日] int NULL,
    [異動日] int NULL,
    [異動処理日] datetime NULL,
    [異動修正区分] tinyint NULL,
    [UpdateTime] datetime NULL,
    [UpdateUser] nvarchar(20) NULL
);

CREATE TABLE [選挙人台帳付帯情報] (
    [個人番号] bigint NOT NULL,
    [名簿区分] tinyint NULL,
    [執行日] datetime NULL,
    [項目５] nvarchar(120) NULL,
    [項目７] nvarchar(120) NULL,
    [項目８] nvarchar(120) NULL,
    [項目９] nvarchar(120) NULL,
    [UpdateTime] datetime NULL,
    [UpdateUser] nvarchar(20) NULL
);

CREATE TABLE [投票情報] (
    [個人番号] bigint NOT NULL,
    [名簿区分] tinyint NULL,
    [執行日] datetime NULL,
    [選挙ID] int NULL,
    [処理ID] int NULL,
    [受付区分] tinyint NULL,
    [投票状態] tinyint NULL,
    [投票日] datetime NULL,
    [投票場所] nvarchar(10) NULL,
    [不在請求日] datetime NULL,
    [不在交付日] datetime NULL,
    [不在交付場所] nvarchar(10) NULL,
    [不在受理日] datetime NULL,
    [不在受理場所] nvarchar(10) NULL,
    [UpdateTime] datetime NULL,
    [UpdateUser] nvarchar(20) NULL
);
GO

-- ===== Rows a first start needs =====
-- Prefecture (c_id 17) and municipality (c_id 18): SystemSetting.GetSetting reads the rest of the
-- settings only when both names are set.
INSERT INTO [SENCOM] ([c_id], [c_key], [c_skey], [c_data], [c_wk]) VALUES
 ('17', '1', '0', N'東京都', '13'),
 ('18', '1', '0', N'千代田区', '131016');

-- Eras: c_key = era number, c_skey = first day as yyyyMMdd (FormatValue.GetFormatData).
INSERT INTO [和暦マスタ] ([c_key], [c_skey], [c_data], [c_wk]) VALUES
 ('1', '18680125', N'明治', 'M'),
 ('2', '19120730', N'大正', 'T'),
 ('3', '19261225', N'昭和', 'S'),
 ('4', '19890108', N'平成', 'H'),
 ('5', '20190501', N'令和', 'R');

-- Election kinds: c_key = ElectionKind as 2 digits, c_wk = 選挙区分, c_swk = 名簿区分,
-- c_data/c_seki/c_ad = formal/general/short name, c_ad2 = voting age.
INSERT INTO [選挙種別マスタ] ([c_key], [c_wk], [c_swk], [c_data], [c_seki], [c_ad], [c_ad2]) VALUES
 ('01', '1', '0', N'衆議院小選挙区選出議員選挙', N'衆議院小選挙区選挙', N'衆小', '18'),
 ('02', '1', '0', N'衆議院比例代表選出議員選挙', N'衆議院比例代表選挙', N'衆比', '18'),
 ('03', '1', '0', N'衆議院議員補欠選挙', N'衆議院補欠選挙', N'衆補', '18'),
 ('04', '1', '0', N'参議院選挙区選出議員選挙', N'参議院選挙区選挙', N'参選', '18'),
 ('05', '1', '0', N'参議院比例代表選出議員選挙', N'参議院比例代表選挙', N'参比', '18'),
 ('06', '1', '0', N'参議院議員補欠選挙', N'参議院補欠選挙', N'参補', '18'),
 ('07', '2', '0', N'東京都知事選挙', N'都知事選挙', N'知事', '18'),
 ('08', '2', '0', N'東京都議会議員選挙', N'都議会議員選挙', N'都議', '18'),
 ('09', '2', '0', N'東京都議会議員補欠選挙', N'都議会補欠選挙', N'都補', '18'),
 ('10', '3', '0', N'千代田区長選挙', N'区長選挙', N'区長', '18'),
 ('11', '3', '0', N'千代田区議会議員選挙', N'区議会議員選挙', N'区議', '18'),
 ('12', '3', '0', N'千代田区議会議員補欠選挙', N'区議会補欠選挙', N'区補', '18'),
 ('13', '1', '0', N'最高裁判所裁判官国民審査', N'国民審査', N'国審', '18'),
 ('99', '1', '9', N'日本国憲法の改正についての国民投票', N'国民投票', N'国民', '18');

INSERT INTO [選挙区分マスタ] ([c_key], [c_data]) VALUES
 ('1', N'国政'),
 ('2', N'県政'),
 ('3', N'市政');

INSERT INTO [名簿区分マスタ] ([c_key], [c_data]) VALUES
 ('0', N'通常'),
 ('1', N'農業委員会'),
 ('2', N'海区'),
 ('3', N'財産区'),
 ('4', N'土地改良区'),
 ('9', N'国民投票');

-- Sign-in: user01 / pass01 in group Admin (レベル 255 = UserAccount.LEVEL_ADMINISTRATOR, every R* 0 = no restriction).
INSERT INTO [グループ情報] ([グループ], [レベル]) VALUES ('Admin', 255);
INSERT INTO [ユーザー情報] ([ID], [パスワード], [担当者コード], [担当者名], [組織コード], [組織名], [役職コード], [役職名], [グループ]) VALUES
 ('user01', 'pass01', '0001', N'選挙 一郎', '001', N'選挙管理委員会事務局', '01', N'主事', 'Admin');

-- ===== Link-data import: code conversions the checks join on =====
-- 汎用マスタ: DataS = standard (feed) code, CodeS = program code.
-- DICR2 選挙種別 (CodeS = 選挙種別マスタ.c_key), DIC12 投票状態, DICR7 不在者投票請求方法, DICZ1 性別,
-- DI008 支援措置期間中コード, DIC15 特定資格登録者. DataS '' is the row an empty value joins through ISNULL(x, '').
INSERT INTO [汎用マスタ] ([ID], [CodeS], [DataS], [UpdateUser]) VALUES
 ('DICR2', '01', '101', '634'),
 ('DICR2', '02', '102', '634'),
 ('DICR2', '03', '103', '634'),
 ('DICR2', '04', '201', '634'),
 ('DICR2', '05', '202', '634'),
 ('DICR2', '06', '203', '634'),
 ('DICR2', '07', '301', '634'),
 ('DICR2', '08', '302', '634'),
 ('DICR2', '09', '303', '634'),
 ('DICR2', '10', '401', '634'),
 ('DICR2', '11', '402', '634'),
 ('DICR2', '12', '403', '634'),
 ('DICR2', '13', '501', '634'),
 ('DICR2', '99', '901', '634'),
 ('DIC12', '0', '', '634'),
 ('DIC12', '1', '01', '634'),
 ('DIC12', '2', '02', '634'),
 ('DIC12', '3', '03', '634'),
 ('DIC12', '4', '04', '634'),
 ('DIC12', '5', '05', '634'),
 ('DIC12', '6', '06', '634'),
 ('DIC12', '7', '07', '634'),
 ('DICR7', '0', '', '634'),
 ('DICR7', '1', '1', '634'),
 ('DICR7', '2', '2', '634'),
 ('DICR7', '3', '3', '634'),
 ('DICZ1', '0', '', '634'),
 ('DICZ1', '1', '1', '634'),
 ('DICZ1', '2', '2', '634'),
 ('DI008', '0', '', '634'),
 ('DI008', '0', '0', '634'),
 ('DI008', '1', '1', '634'),
 ('DIC15', '0', '', '634'),
 ('DIC15', '0', '0', '634'),
 ('DIC15', '1', '1', '634');

-- CodePKG '' writes no 選挙人異動情報 row (sql_insert_ido: CodePKG <> '').
INSERT INTO [_di_異動変換] ([ID], [CodeSTD], [CodePKG], [異動事由種別], [異動日ID]) VALUES
 ('DI006', '01', '', NULL, NULL),
 ('DI006', '02', '', NULL, NULL),
 ('DI006', '03', '31', 3, 2),
 ('DI006', '04', '41', 4, 1),
 ('DI120', '', '', NULL, NULL),
 ('DI120', '11', '11', 1, 1),
 ('DI120', '21', '21', 2, 1),
 ('DI120', '31', '31', 3, 1),
 ('DI005', '', '', NULL, NULL),
 ('DI005', '01', '01', 1, 2),
 ('DI005', '02', '02', 4, 2),
 ('DI005', '03', '03', 3, 2),
 ('DI901', '', '', NULL, NULL),
 ('DI901', '0', '', NULL, NULL),
 ('DI901', '1', '91', 9, 3),
 ('DI902', '', '', NULL, NULL),
 ('DI902', '0', '', NULL, NULL),
 ('DI902', '1', '92', 5, 2);

-- 町字 (address town) codes of the municipality.
INSERT INTO [町丁目マスタ] ([c_key], [c_data]) VALUES
 ('0001001', N'千代田'),
 ('0002001', N'丸の内一丁目'),
 ('0002002', N'丸の内二丁目'),
 ('0003001', N'大手町一丁目'),
 ('0003002', N'大手町二丁目');

-- Municipality codes (with check digit) for moved-out addresses.
INSERT INTO [ken_add2] ([h1], [h2], [h3]) VALUES
 ('011002', N'北海道', N'札幌市'),
 ('131016', N'東京都', N'千代田区'),
 ('131024', N'東京都', N'中央区'),
 ('131032', N'東京都', N'港区'),
 ('271004', N'大阪府', N'大阪市');
GO
