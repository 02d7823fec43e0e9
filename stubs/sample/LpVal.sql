-- Sample standing in for the installed estimating product's data (not the product's own):
-- an installation's LpVal.mdb, market prices and packages.
CREATE TABLE Version (Ver TEXT, Comment TEXT);
INSERT INTO Version VALUES ('2025,1,0', '');
CREATE TABLE Special_Package (SpecialCode TEXT, Name TEXT, Price DOUBLE);
INSERT INTO Special_Package VALUES ('S001', '舗装', 1500);
CREATE TABLE Val820s (Code TEXT, ValCode TEXT, Name TEXT, Quantity2 DOUBLE, Price DOUBLE);
INSERT INTO Val820s VALUES ('820001', '820001', '区画線', 7, 300);
