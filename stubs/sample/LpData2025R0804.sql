-- Sample standing in for the installed estimating product's data (not the product's own):
-- the kit's April labour price master: one price column per prefecture.
CREATE TABLE Cri (Code TEXT, cName TEXT, cStand TEXT, cUnit TEXT, 東京都 DOUBLE, 神奈川県 DOUBLE, 埼玉県 DOUBLE, 千葉県 DOUBLE,
  茨城県 DOUBLE, 群馬県 DOUBLE, 大阪府 DOUBLE);
INSERT INTO Cri VALUES ('0001', '普通作業員', '', '人', 26000, 25100, 24300, 23900, 22100, 21700, 24800),
  ('0002', '特殊作業員', '', '人', 31000, 30100, 29300, 28900, 27100, 26700, 29800),
  ('0003', '軽作業員', '', '人', 19000, 18100, 17300, 16900, 15100, 14700, 17800);
CREATE TABLE RoumuHosei (Code TEXT, Hosei DOUBLE);
INSERT INTO RoumuHosei VALUES ('0001', 1.04), ('0002', 1.05);
