-- Table serials, which tAddRecord.aspx lists and testreg.aspx hands out and registers, with a few
-- sample serials. The start makes dbdemo.mdb from this script when that file is missing.
CREATE TABLE serials (
  xlhID INTEGER PRIMARY KEY AUTOINCREMENT,
  CISHU INTEGER NOT NULL DEFAULT 0,
  YUEFEN INTEGER,
  SHULIANG INTEGER,
  SERIAL VARCHAR(29),
  RIQI0 DATETIME,
  RIQI1 DATETIME,
  RIQI2 DATETIME,
  USERDW VARCHAR(255),
  JIQIHAO VARCHAR(10),
  IP VARCHAR(50)
);
-- Unregistered serials, and among them one registered within its months and one registered past
-- them (RIQI0 more than YUEFEN*31 days ago).
INSERT INTO serials (YUEFEN, SHULIANG, SERIAL) VALUES (12, 1, 'A1B2C-D3E4F-G5H6J-K7L8M-N9P01');
INSERT INTO serials (CISHU, YUEFEN, SHULIANG, SERIAL, RIQI0, RIQI1, RIQI2, USERDW, JIQIHAO, IP) VALUES
  (2, 12, 1, 'K7QX2-M4RT9-B8NW3-H6JP5-C2VD1', datetime('now', 'localtime', '-40 days'),
   datetime('now', 'localtime', '-40 days'), datetime('now', 'localtime', '-3 days'),
   '示例贸易有限公司', '3F8A1C7E20', '127.0.0.1');
INSERT INTO serials (YUEFEN, SHULIANG, SERIAL) VALUES
  (12, 1, 'A1B2C-D3E4F-G5H6J-K7L8M-N9P02'),
  (12, 1, 'A1B2C-D3E4F-G5H6J-K7L8M-N9P03'),
  (12, 1, 'A1B2C-D3E4F-G5H6J-K7L8M-N9P04');
INSERT INTO serials (CISHU, YUEFEN, SHULIANG, SERIAL, RIQI0, RIQI1, RIQI2, USERDW, JIQIHAO, IP) VALUES
  (1, 1, 1, 'P3LZ8-W5KD2-T9FM6-R1GH4-N7YB3', datetime('now', 'localtime', '-90 days'),
   NULL, datetime('now', 'localtime', '-90 days'), '示例工程研究所', '9B2D4E6F81', '127.0.0.1');
INSERT INTO serials (YUEFEN, SHULIANG, SERIAL) VALUES
  (6, 2, 'A1B2C-D3E4F-G5H6J-K7L8M-N9P05'),
  (6, 2, 'A1B2C-D3E4F-G5H6J-K7L8M-N9P06'),
  (6, 2, 'A1B2C-D3E4F-G5H6J-K7L8M-N9P07'),
  (6, 2, 'A1B2C-D3E4F-G5H6J-K7L8M-N9P08'),
  (24, 5, 'A1B2C-D3E4F-G5H6J-K7L8M-N9P09'),
  (24, 5, 'A1B2C-D3E4F-G5H6J-K7L8M-N9P10');
