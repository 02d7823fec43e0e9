-- Sample standing in for the installed estimating product's data (not the product's own):
-- the kit's February settings release.
CREATE TABLE Setting (Type INTEGER, Name TEXT, StrValue TEXT);
INSERT INTO Setting VALUES (1, '表示', '1'), (2, '新設定', 'A');
