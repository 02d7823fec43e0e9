-- Sample standing in for the installed estimating product's data (not the product's own):
-- the kit's March package release.
CREATE TABLE ConvertBookPackageVal (Pref TEXT, Code TEXT, Price DOUBLE);
INSERT INTO ConvertBookPackageVal VALUES ('東京都', 'P001', 5200);
CREATE TABLE ConvertBookSpecialVal (Pref TEXT, Code TEXT, Price DOUBLE);
INSERT INTO ConvertBookSpecialVal VALUES ('東京都', 'S001', 900);
