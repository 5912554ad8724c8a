-- Stand-in for the School PRO 学校会計 Access database: the three tables that
-- 002_KiriToDotNetConvert writes, with the columns its INSERT statements name.
-- Make the database file with: sqlite3 Kaikei.mdb < stubs/Kaikei.sql
CREATE TABLE 会計科目マスタ (
  開始月 INTEGER, 会計名コード TEXT, 会計名 TEXT, 項 TEXT, 目 TEXT, 節 TEXT, 収支 TEXT,
  同一通帳管理 TEXT, 備考 TEXT, 項1 TEXT, 年度 INTEGER, KCD TEXT, CODE TEXT
);
CREATE TABLE 会計管理 (
  年度 INTEGER, 年月日 DATETIME, 会計名コード TEXT, 摘要 TEXT, 支払先 TEXT,
  予算額 INTEGER, 収入額 INTEGER, 支出額 INTEGER, SEQ INTEGER, 収支 TEXT, 項 TEXT, 目 TEXT, 節 TEXT,
  年 TEXT, 月 TEXT, 日 TEXT, 元号 TEXT, 伝番 INTEGER, 西暦年度 INTEGER
);
CREATE TABLE 同一通帳管理 (
  項1 TEXT, 項 TEXT, 同一通帳管理 TEXT, 年度 INTEGER
);
