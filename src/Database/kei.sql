-- Accounting database (Kei): the tables and columns that LANNEDEX reads. Plain types that
-- SQL Server and PostgreSQL both take: codes, months and yyyymmdd dates INTEGER, amounts NUMERIC.

CREATE TABLE KF02 (
    会社名 VARCHAR(60)
);

CREATE TABLE KF04 (
    固定科目No INTEGER,
    内部科目コード INTEGER,
    分類コード INTEGER
);

CREATE TABLE KF05 (
    処理月数 INTEGER,
    年月 INTEGER
);

CREATE TABLE KF06 (
    データ区分 INTEGER,
    システム区分略称 VARCHAR(60)
);

CREATE TABLE KF10 (
    内部科目コード INTEGER,
    科目コード INTEGER,
    科目名 VARCHAR(60),
    貸借区分 INTEGER,
    工事入力区分 INTEGER,
    工事要素区分 INTEGER
);

CREATE TABLE KF12 (
    内部科目コード INTEGER,
    補助コード INTEGER,
    期首残高 NUMERIC(15)
);

CREATE TABLE KF20 (
    業種コード INTEGER,
    業種名 VARCHAR(60)
);

CREATE TABLE KF21 (
    担当者コード INTEGER,
    担当者名 VARCHAR(60)
);

CREATE TABLE KF25 (
    工事コード INTEGER,
    登録月数 INTEGER,
    契約No INTEGER,
    前期末入金残 NUMERIC(15),
    請負金 NUMERIC(15),
    消費税 NUMERIC(15),
    実行予算合計 NUMERIC(15)
);

-- KF71 and KF72: unpaid-transfer slips. 削除ＦＬＧ is full-width.
CREATE TABLE KF71 (
    データ区分 INTEGER,
    月数 INTEGER,
    伝票No INTEGER,
    伝票日付 INTEGER,
    品名コード INTEGER,
    品名 VARCHAR(60),
    科目コード INTEGER,
    補助コード INTEGER,
    未成工事支出金内訳 INTEGER,
    金額 NUMERIC(15),
    消費税取引区分 INTEGER,
    消費税課税区分 INTEGER,
    消費税課税区分修正 INTEGER,
    事業区分 INTEGER,
    税率区分 INTEGER,
    新旧区分 INTEGER,
    外税消費税 NUMERIC(15),
    内税消費税 NUMERIC(15),
    工事コード INTEGER,
    工種コード INTEGER,
    未払科目コード INTEGER,
    業者コード INTEGER,
    削除ＦＬＧ INTEGER,
    業種コード INTEGER
);

CREATE TABLE KF72 (
    データ区分 INTEGER,
    月数 INTEGER,
    伝票No INTEGER,
    伝票日付 INTEGER,
    品名コード INTEGER,
    品名 VARCHAR(60),
    科目コード INTEGER,
    補助コード INTEGER,
    未成工事支出金内訳 INTEGER,
    金額 NUMERIC(15),
    消費税取引区分 INTEGER,
    消費税課税区分 INTEGER,
    消費税課税区分修正 INTEGER,
    事業区分 INTEGER,
    税率区分 INTEGER,
    新旧区分 INTEGER,
    外税消費税 NUMERIC(15),
    内税消費税 NUMERIC(15),
    工事コード INTEGER,
    工種コード INTEGER,
    未払科目コード INTEGER,
    業者コード INTEGER,
    削除ＦＬＧ INTEGER,
    業種コード INTEGER
);

-- KF76: journal slips, in the column order that the UNION ALL branches of MergeK76 assume.
CREATE TABLE KF76 (
    データ区分 INTEGER,
    月数 INTEGER,
    伝票No INTEGER,
    伝票日付 INTEGER,
    品名摘要コード INTEGER,
    品名摘要名 VARCHAR(60),
    借方科目コード INTEGER,
    借方補助コード INTEGER,
    借方未成工事内訳 INTEGER,
    借方発注者コード INTEGER,
    借方金額 NUMERIC(15),
    借方消費税取引区分 INTEGER,
    借方消費税課税区分 INTEGER,
    借方消費税課税区分修正 INTEGER,
    借方事業区分 INTEGER,
    借方税率区分 INTEGER,
    借方新旧区分 INTEGER,
    借方外税消費税 NUMERIC(15),
    借方内税消費税 NUMERIC(15),
    借方工事コード INTEGER,
    借方工種コード INTEGER,
    貸方科目コード INTEGER,
    貸方補助コード INTEGER,
    貸方未成工事内訳 INTEGER,
    貸方発注者コード INTEGER,
    貸方金額 NUMERIC(15),
    貸方消費税取引区分 INTEGER,
    貸方消費税課税区分 INTEGER,
    貸方消費税課税区分修正 INTEGER,
    貸方事業区分 INTEGER,
    貸方率区分 INTEGER,
    貸方新旧区分 INTEGER,
    貸方外税消費税 NUMERIC(15),
    貸方内税消費税 NUMERIC(15),
    貸方工事コード INTEGER,
    貸方工種コード INTEGER,
    数量 NUMERIC(15),
    単価 NUMERIC(15),
    削除FLG INTEGER,
    借方業種コード INTEGER,
    貸方業種コード INTEGER,
    仕訳伝票番号 INTEGER
);

CREATE TABLE KF80 (
    工事コード INTEGER,
    内部科目コード INTEGER,
    借方 NUMERIC(15),
    貸方 NUMERIC(15),
    消費税 NUMERIC(15),
    借方未成 NUMERIC(15),
    貸方未成 NUMERIC(15),
    消費税未成 NUMERIC(15)
);
