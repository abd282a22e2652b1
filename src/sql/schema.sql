-- KSP schema and the rows the library's jobs read. Loaded by .ci/run; safe to load again.
DROP TABLE IF EXISTS nengo, cookie, syumoku, denkbn, haraikbn, ksp_sample;

-- Japanese eras: code, name, first and last day (yyyymmdd)
CREATE TABLE nengo (cd varchar(1) PRIMARY KEY, name varchar(10) NOT NULL, startdate char(8) NOT NULL, enddate char(8) NOT NULL);
INSERT INTO nengo VALUES
  ('M', '明治', '18680101', '19120729'),
  ('T', '大正', '19120730', '19261224'),
  ('S', '昭和', '19261225', '19890107'),
  ('H', '平成', '19890108', '20190430'),
  ('R', '令和', '20190501', '99991231');

-- saved values (z0cookie): terminal, process, key, value
CREATE TABLE cookie (termid varchar(64), procid varchar(64), keyname varchar(64), free_value varchar(1000), PRIMARY KEY (termid, procid, keyname));

-- code lists (codelist.ini)
CREATE TABLE syumoku (cd varchar(2) PRIMARY KEY, item_name varchar(40) NOT NULL);
INSERT INTO syumoku VALUES ('01', '火災'), ('02', '調査報告書'), ('03', 'レンタカー'), ('07', '自動車賠償責任'), ('10', '集金'), ('11', '新規'), ('20', 'がん'), ('90', 'その他');
CREATE TABLE denkbn (cd varchar(1) PRIMARY KEY, slip_name varchar(40) NOT NULL);
INSERT INTO denkbn VALUES ('1', '集金'), ('2', '直入'), ('3', '振込'), ('5', '未払い計上'), ('6', '解約返料');
CREATE TABLE haraikbn (cd varchar(1) PRIMARY KEY, payment_name varchar(40) NOT NULL);
INSERT INTO haraikbn VALUES ('1', '通常分'), ('2', '一時払い'), ('3', '即払い');

-- a table and a stored function for the data-layer jobs (transactions, doProcedure)
CREATE TABLE ksp_sample (id integer PRIMARY KEY, name varchar(40));
CREATE OR REPLACE FUNCTION ksp_calc(a integer, b integer, OUT total integer, OUT product integer)
  AS $$ SELECT a + b, a * b $$ LANGUAGE sql;
