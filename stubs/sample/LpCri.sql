-- Sample standing in for the installed estimating product's data (not the product's own):
-- an installation's LpCri.mdb, regions and labour prices per price slot.
CREATE TABLE Version (Ver TEXT, Comment TEXT);
INSERT INTO Version VALUES ('2025,1,0', '');
CREATE TABLE 地区名 (ID INTEGER, 地区名 TEXT, コメント TEXT);
INSERT INTO 地区名 VALUES (1, '東京', '単価1,東京,100'), (2, '神奈川', '単価2,神奈川,100'), (3, '埼玉', '単価3,埼玉,100'),
  (4, '千葉', '単価4,千葉,100'), (5, '東京90', '単価1,×,90,'), (6, '茨城', '単価6,茨城,100'), (7, '群馬', '単価7,群馬,100'),
  (8, '', ''), (9, '', ''), (10, '', '');
CREATE TABLE Cri (Code TEXT, cName TEXT, cStand TEXT, cUnit TEXT, Price1 DOUBLE, Price2 DOUBLE, Price3 DOUBLE, Price4 DOUBLE,
  Price5 DOUBLE, Price6 DOUBLE, Price7 DOUBLE, Price8 DOUBLE, Price9 DOUBLE, Price10 DOUBLE);
INSERT INTO Cri VALUES ('0001', '普通作業員', '', '人', 20000, 19000, 18000, 17000, 18000, 16000, 15000, 0, 0, 0),
  ('0002', '特殊作業員', '', '人', 25000, 24000, 23000, 22000, 22500, 21000, 20000, 0, 0, 0),
  ('9001', '利用者の単価', '', '式', 1000, 1000, 1000, 1000, 1000, 1000, 1000, 0, 0, 0);
CREATE TABLE RoumuHosei (Code TEXT, Hosei DOUBLE);
INSERT INTO RoumuHosei VALUES ('0001', 1.0);
