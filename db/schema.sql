-- MT2491 database: the tables and columns that the program's SQL reads (PostgreSQL).
DROP TABLE IF EXISTS TENPO, BUNRI, DBNRI, BUMON, SIIRE, MAKER, HINBAN, SYOHN, SNAME, SYSTM, MSG, ZAIKO;

CREATE TABLE TENPO  (KAISYA integer NOT NULL, CD integer NOT NULL, NM text, PRIMARY KEY (KAISYA, CD));
CREATE TABLE BUNRI  (KAISYA integer NOT NULL, CD integer NOT NULL, NM text, PRIMARY KEY (KAISYA, CD));
CREATE TABLE DBNRI  (KAISYA integer NOT NULL, CD integer NOT NULL, NM text, PRIMARY KEY (KAISYA, CD));
CREATE TABLE BUMON  (KAISYA integer NOT NULL, CD integer NOT NULL, NM text, GRUP integer, ZKUBN integer, PRIMARY KEY (KAISYA, CD));
CREATE TABLE SIIRE  (KAISYA integer NOT NULL, CD integer NOT NULL, NM text, PRIMARY KEY (KAISYA, CD));
CREATE TABLE MAKER  (KAISYA integer NOT NULL, CD integer NOT NULL, NM text, PRIMARY KEY (KAISYA, CD));
CREATE TABLE HINBAN (KAISYA integer NOT NULL, MAKER integer NOT NULL, HINBAN text NOT NULL, NM text, PRIMARY KEY (KAISYA, MAKER, HINBAN));
CREATE TABLE SYOHN  (KAISYA integer NOT NULL, TENPO integer NOT NULL, HINBAN text NOT NULL, COLONO integer NOT NULL, COLOR text,
                     SIZENO integer NOT NULL, SSIZE text, UKINS numeric, BUMON integer, SIIRE integer, MAKER integer,
                     PRIMARY KEY (KAISYA, TENPO, HINBAN, COLONO, SIZENO));
CREATE TABLE SNAME  (KAISYA integer NOT NULL, MAIN integer NOT NULL, SUB bigint NOT NULL, NM text, NM2 text, VALUE1 numeric,
                     PRIMARY KEY (KAISYA, MAIN, SUB));
CREATE TABLE SYSTM  (KAISYA integer PRIMARY KEY, HAJIME integer, SIME integer);
CREATE TABLE MSG    (CD integer PRIMARY KEY, MSG1 text);
CREATE TABLE ZAIKO  (KAISYA integer NOT NULL, TENPO integer NOT NULL, HIZUKE integer NOT NULL, KBN integer NOT NULL,
                     HINBAN text NOT NULL, COLONO integer, COLOR text, SIZENO integer, SSIZE text,
                     BUMON integer, SIIRE integer, MAKER integer, KOSU numeric, UKEI numeric, DKEI numeric);
CREATE INDEX ZAIKO_IX ON ZAIKO (KAISYA, TENPO, HINBAN);

CREATE OR REPLACE FUNCTION NVL(numeric, numeric) RETURNS numeric AS 'SELECT COALESCE($1, $2)' LANGUAGE sql IMMUTABLE;

INSERT INTO MSG (CD, MSG1) VALUES
 (15, '該当するデータがありません。'),
 (17, '入力内容に誤りがあります。'),
 (20, '書き出しに失敗しました。'),
 (21, '書き出しを中止しました。'),
 (22, 'ファイル名の拡張子が違います。'),
 (23, 'ファイル名の拡張子が違います。'),
 (26, 'ＣＳＶ書出し中です。'),
 (27, 'ＣＳＶ書出しが完了しました。'),
 (28, 'ＰＤＦ書出しの準備中です。'),
 (29, 'ＰＤＦ書出し中です。'),
 (37, 'データを集計中です。'),
 (87, '＊＊＊名称不明＊＊＊'),
 (90, '画面定義ファイルが読み込めません。');
