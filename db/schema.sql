-- SK2130 担当者会員非会員売上一覧表: テーブルとメッセージ
-- db/start.sh から何度でも流せるように IF NOT EXISTS / ON CONFLICT で作成する。

-- 売上集計（日別・店舗・担当者・得意先・分類別）
CREATE TABLE IF NOT EXISTS urtzm (
    urdate  integer       NOT NULL,           -- 計上日 yyyymmdd
    tenpo   integer       NOT NULL,           -- 店舗
    tanto   bigint        NOT NULL,           -- 担当者
    kayku   bigint        NOT NULL DEFAULT 0, -- 得意先（客コード、0:なし）
    dbnri   integer       NOT NULL DEFAULT 0, -- 大分類
    bunri   integer       NOT NULL DEFAULT 0, -- 分類
    bumon   integer       NOT NULL DEFAULT 0, -- 部門
    siire   integer       NOT NULL DEFAULT 0, -- 仕入先
    maker   bigint        NOT NULL DEFAULT 0, -- メーカー
    clas    integer       NOT NULL DEFAULT 0, -- クラス
    syohn   bigint        NOT NULL DEFAULT 0, -- 商品
    report  integer       NOT NULL DEFAULT 0, -- レポート
    itaku   integer       NOT NULL DEFAULT 0, -- 委託
    regi    integer       NOT NULL DEFAULT 0, -- レジ
    kosu    numeric(15,0) NOT NULL DEFAULT 0, -- 売上点数
    urkei   numeric(15,0) NOT NULL DEFAULT 0, -- 売上金額
    ksuu    numeric(15,0) NOT NULL DEFAULT 0  -- 客数
);
CREATE INDEX IF NOT EXISTS urtzm_idx_1 ON urtzm (urdate, tenpo);

-- 店舗マスタ
CREATE TABLE IF NOT EXISTS tenpo (
    kaisya   integer     NOT NULL DEFAULT 1,
    tenpo    integer     PRIMARY KEY,
    tenpo_nm varchar(40) NOT NULL DEFAULT ''
);

-- 担当者マスタ
CREATE TABLE IF NOT EXISTS tanto (
    kaisya   integer     NOT NULL DEFAULT 1,
    tanto    bigint      PRIMARY KEY,
    tanto_nm varchar(40) NOT NULL DEFAULT '',
    tenpo    integer     NOT NULL            -- 所属店舗
);

-- 得意先（会員）マスタ
CREATE TABLE IF NOT EXISTS kmf (
    kayku    bigint      PRIMARY KEY,
    kayku_nm varchar(40) NOT NULL DEFAULT ''
);

-- システムマスタ
CREATE TABLE IF NOT EXISTS systm (
    kaisya integer PRIMARY KEY,
    hajime integer NOT NULL DEFAULT 4,        -- 期首月
    sime   integer NOT NULL DEFAULT 0         -- 締日（0:月末）
);

-- メッセージ
CREATE TABLE IF NOT EXISTS msg (
    msgno1 integer      NOT NULL,
    msgno2 integer      NOT NULL,
    msg    varchar(200) NOT NULL,
    PRIMARY KEY (msgno1, msgno2)
);

INSERT INTO systm (kaisya, hajime, sime) VALUES (1, 4, 0) ON CONFLICT DO NOTHING;

INSERT INTO msg (msgno1, msgno2, msg) VALUES
    (15, 15, '該当データがありません。'),
    (17, 17, '入力内容に誤りがあります。確認してください。'),
    (20, 20, 'ファイルの書込みでエラーが発生しました。'),
    (21, 21, 'ファイル名が入力されていません。'),
    (22, 22, 'ＣＳＶ書出しを中止しました。'),
    (23, 23, 'ＰＤＦ作成を中止しました。'),
    (24, 24, '印刷中です。しばらくお待ちください。'),
    (25, 25, '印刷が完了しました。'),
    (26, 26, 'ＣＳＶ書出し中です。しばらくお待ちください。'),
    (27, 27, 'ＣＳＶ書出しが完了しました。'),
    (28, 28, 'ＰＤＦ作成中です。しばらくお待ちください。'),
    (29, 29, 'ＰＤＦ作成が完了しました。'),
    (37, 37, '集計中です。しばらくお待ちください。'),
    (90, 90, '画面定義ファイルが読み込めません。')
ON CONFLICT (msgno1, msgno2) DO UPDATE SET msg = EXCLUDED.msg;
