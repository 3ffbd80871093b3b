-- MT1080 顧客CSV取込: the tables that the screen reads and writes (PostgreSQL).

CREATE TABLE tenpo (
  kaisya integer NOT NULL,
  cd     integer NOT NULL,
  name   text    NOT NULL DEFAULT '',
  PRIMARY KEY (kaisya, cd)
);

CREATE TABLE bumon (
  kaisya integer NOT NULL,
  cd     integer NOT NULL,
  name   text    NOT NULL DEFAULT '',
  PRIMARY KEY (kaisya, cd)
);

-- Staff: a password of 0 is asked for by no one.
CREATE TABLE tanto (
  kaisya   integer NOT NULL,
  cd       bigint  NOT NULL,
  name     text    NOT NULL DEFAULT '',
  password integer NOT NULL DEFAULT 0,
  level    integer NOT NULL DEFAULT 0,
  PRIMARY KEY (kaisya, cd)
);

-- The name master: main code 91 to 96 hold the free items 1 to 6 of the customer.
CREATE TABLE sname (
  kaisya integer NOT NULL,
  main   integer NOT NULL,
  sub    integer NOT NULL,
  name   text    NOT NULL DEFAULT '',
  PRIMARY KEY (kaisya, main, sub)
);

-- The customer master; dates are yyyymmdd and times hhmmss.
CREATE TABLE kmf (
  kaisya    integer NOT NULL,
  cd        bigint  NOT NULL,
  ccd       bigint  NOT NULL DEFAULT 0,
  nm        text, kana text, tel text, keitai text, fax text, mail text, mail1 text,
  zipcd     text, addr1 text, addr2 text, addr3 text,
  oyacd     bigint  NOT NULL DEFAULT 0,
  tenpo     integer NOT NULL DEFAULT 0,
  tanto     integer NOT NULL DEFAULT 0,
  syokaisya bigint  NOT NULL DEFAULT 0,
  nyukai    integer NOT NULL DEFAULT 0,
  sex       integer NOT NULL DEFAULT 0,
  marr      integer NOT NULL DEFAULT 0,
  tymd      integer NOT NULL DEFAULT 0,
  sykgyo    integer NOT NULL DEFAULT 0,
  chiku     integer NOT NULL DEFAULT 0,
  rank      integer NOT NULL DEFAULT 0,
  skubn1    integer NOT NULL DEFAULT 0,
  skubn2    integer NOT NULL DEFAULT 0,
  skubn3    integer NOT NULL DEFAULT 0,
  skubn4    integer NOT NULL DEFAULT 0,
  skubn5    integer NOT NULL DEFAULT 0,
  skubn6    integer NOT NULL DEFAULT 0,
  meiflg    integer NOT NULL DEFAULT 0,
  dmflg     integer NOT NULL DEFAULT 0,
  mailflg   integer NOT NULL DEFAULT 0,
  bkkubn    integer NOT NULL DEFAULT 0,
  kakflg    integer NOT NULL DEFAULT 0,
  uoyacd    bigint  NOT NULL DEFAULT 0,
  gendo     numeric NOT NULL DEFAULT 0,
  sime1 integer NOT NULL DEFAULT 0, site1 integer NOT NULL DEFAULT 0,
  sime2 integer NOT NULL DEFAULT 0, site2 integer NOT NULL DEFAULT 0,
  sime3 integer NOT NULL DEFAULT 0, site3 integer NOT NULL DEFAULT 0,
  sime4 integer NOT NULL DEFAULT 0, site4 integer NOT NULL DEFAULT 0,
  kyakukubn integer NOT NULL DEFAULT 0,
  udate     integer NOT NULL DEFAULT 0,
  pdate     integer NOT NULL DEFAULT 0,
  point     integer NOT NULL DEFAULT 0,
  memo      text,
  ptime     integer NOT NULL DEFAULT 0,
  deldate   integer NOT NULL DEFAULT 0,
  prank     integer NOT NULL DEFAULT 0,
  yukodate  integer NOT NULL DEFAULT 0,
  tnmtno    integer NOT NULL DEFAULT 0,  -- the terminal that wrote the row
  pgmid     text,                        -- the program that wrote the row
  PRIMARY KEY (kaisya, cd)
);

-- The customers to send to the stores, as the customer master held them when written.
CREATE TABLE kmf_send (LIKE kmf);

CREATE TABLE msg (
  no  integer PRIMARY KEY,
  msg text    NOT NULL
);

INSERT INTO msg (no, msg) VALUES
  (20, 'ファイルの書出しでエラーが発生しました。'),
  (21, 'ファイルの選択を中止しました。'),
  (22, 'ファイルが正しく指定されませんでした。'),
  (23, 'ＰＤＦファイル（.PDF）を指定してください。'),
  (24, 'エラーリストを印字しています。しばらくお待ちください。'),
  (25, 'エラーリストの印字を終了しました。'),
  (26, 'エラーＣＳＶの書出し先を指定してください。'),
  (27, 'エラーＣＳＶの書出しを終了しました。'),
  (28, 'エラーＰＤＦの書出し先を指定してください。'),
  (29, 'エラーＰＤＦを書出しています。'),
  (90, '画面定義ファイルが読めません。画面を終了します。');
