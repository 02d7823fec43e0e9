-- Sample standing in for the installed estimating product's data (not the product's own):
-- the kit's April market price release.
CREATE TABLE Special_Package (SpecialCode TEXT, Name TEXT, Price DOUBLE);
INSERT INTO Special_Package VALUES ('S001', '舗装', 1600), ('S002', '防護柵', 8000);
CREATE TABLE Val820s (Code TEXT, ValCode TEXT, Name TEXT, Quantity2 DOUBLE, Price DOUBLE);
INSERT INTO Val820s VALUES ('820001', '820001', '区画線', 1, 320), ('820002', '820002', '区画線 消去', 1, 150);
