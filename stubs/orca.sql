-- Stand-in for the clinic's receipt-system database: only the tables and columns that src/frmMain.vb's SQL names,
-- with a small sample data set. Loaded by stubs/db.sh.
SET client_min_messages = warning;
DROP TABLE IF EXISTS tbl_ptnum, tbl_ptinf, tbl_sryact, tbl_tensu, tbl_sryacct_main, tbl_ptcom;

CREATE TABLE tbl_ptnum (ptid numeric(10) PRIMARY KEY, ptnum varchar(20) NOT NULL);
CREATE TABLE tbl_ptinf (ptid numeric(10) PRIMARY KEY, kananame varchar(100), name varchar(100), sex char(1), birthday char(8));
CREATE TABLE tbl_tensu (srycd varchar(9) PRIMARY KEY, name varchar(200), taniname varchar(20));
-- 剤ごとの診療行為: 薬剤コード・数量・回数が5組まで
CREATE TABLE tbl_sryact (
  ptid numeric(10), sryka char(2), sryym char(6), srykbn char(2), zainum numeric(8),
  srycd1 varchar(9), srysuryo1 numeric(10,5), srykaisu1 numeric(3),
  srycd2 varchar(9), srysuryo2 numeric(10,5), srykaisu2 numeric(3),
  srycd3 varchar(9), srysuryo3 numeric(10,5), srykaisu3 numeric(3),
  srycd4 varchar(9), srysuryo4 numeric(10,5), srykaisu4 numeric(3),
  srycd5 varchar(9), srysuryo5 numeric(10,5), srykaisu5 numeric(3)
);
-- 剤ごとの日別回数 (day_N: その月のN日の投与日数・回数)
CREATE TABLE tbl_sryacct_main (
  ptid numeric(10), zainum numeric(8), sryym char(6),
  day_1 numeric(3) NOT NULL DEFAULT 0,
  day_2 numeric(3) NOT NULL DEFAULT 0,
  day_3 numeric(3) NOT NULL DEFAULT 0,
  day_4 numeric(3) NOT NULL DEFAULT 0,
  day_5 numeric(3) NOT NULL DEFAULT 0,
  day_6 numeric(3) NOT NULL DEFAULT 0,
  day_7 numeric(3) NOT NULL DEFAULT 0,
  day_8 numeric(3) NOT NULL DEFAULT 0,
  day_9 numeric(3) NOT NULL DEFAULT 0,
  day_10 numeric(3) NOT NULL DEFAULT 0,
  day_11 numeric(3) NOT NULL DEFAULT 0,
  day_12 numeric(3) NOT NULL DEFAULT 0,
  day_13 numeric(3) NOT NULL DEFAULT 0,
  day_14 numeric(3) NOT NULL DEFAULT 0,
  day_15 numeric(3) NOT NULL DEFAULT 0,
  day_16 numeric(3) NOT NULL DEFAULT 0,
  day_17 numeric(3) NOT NULL DEFAULT 0,
  day_18 numeric(3) NOT NULL DEFAULT 0,
  day_19 numeric(3) NOT NULL DEFAULT 0,
  day_20 numeric(3) NOT NULL DEFAULT 0,
  day_21 numeric(3) NOT NULL DEFAULT 0,
  day_22 numeric(3) NOT NULL DEFAULT 0,
  day_23 numeric(3) NOT NULL DEFAULT 0,
  day_24 numeric(3) NOT NULL DEFAULT 0,
  day_25 numeric(3) NOT NULL DEFAULT 0,
  day_26 numeric(3) NOT NULL DEFAULT 0,
  day_27 numeric(3) NOT NULL DEFAULT 0,
  day_28 numeric(3) NOT NULL DEFAULT 0,
  day_29 numeric(3) NOT NULL DEFAULT 0,
  day_30 numeric(3) NOT NULL DEFAULT 0,
  day_31 numeric(3) NOT NULL DEFAULT 0
);
CREATE TABLE tbl_ptcom (ptid numeric(10), zainum numeric(8), inputcoment varchar(400));

INSERT INTO tbl_ptnum VALUES (1, '00001'), (2, '00002'), (3, '00003');
INSERT INTO tbl_ptinf VALUES
  (1, 'ヤマダ タロウ', '山田 太郎', '1', '19700102'),
  (2, 'サトウ ハナコ', '佐藤 花子', '2', '19890108'),
  (3, 'スズキ イチロウ', '鈴木 一郎', '1', '19260101');
INSERT INTO tbl_tensu VALUES
  ('620000001', 'アムロジピン錠５ｍｇ', '錠'),
  ('620000002', 'ロキソプロフェン錠６０ｍｇ', '錠'),
  ('620000003', 'ファモチジン錠２０ｍｇ', '錠');
-- 山田: 11月5日に2種類を30日分, 佐藤: 12月1日に1.5錠を60日分, 鈴木: 11月10日に14日分
INSERT INTO tbl_sryact (ptid, sryka, sryym, srykbn, zainum, srycd1, srysuryo1, srykaisu1, srycd2, srysuryo2, srykaisu2) VALUES
  (1, '01', '202611', '21', 1, '620000001', 1.00000, 30, '620000003', 2.00000, 30),
  (2, '01', '202612', '21', 2, '620000002', 1.50000, 60, NULL, NULL, NULL),
  (3, '01', '202611', '21', 3, '620000002', 3.00000, 14, NULL, NULL, NULL);
INSERT INTO tbl_sryacct_main (ptid, zainum, sryym, day_5, day_1, day_10) VALUES
  (1, 1, '202611', 30, 0, 0), (2, 2, '202612', 0, 60, 0), (3, 3, '202611', 0, 0, 14),
  (1, 11, '202611', 1, 0, 0), (1, 12, '202611', 0, 0, 1), (2, 21, '202612', 0, 1, 0);
INSERT INTO tbl_ptcom VALUES
  (1, 11, '血圧 安定'), (1, 12, '次回 採血予定'), (2, 21, '胃の不調あり');
