-- Sample standing in for the installed estimating product's data (not the product's own):
-- an installation's LpPackage.mdb, construction packages per prefecture.
CREATE TABLE Version (Ver TEXT, Comment TEXT);
INSERT INTO Version VALUES ('2025,1,0', '');
CREATE TABLE ConvertBookPackageVal (Pref TEXT, Code TEXT, Price DOUBLE);
INSERT INTO ConvertBookPackageVal VALUES ('東京都', 'P001', 5000);
CREATE TABLE ConvertBookSpecialVal (Pref TEXT, Code TEXT, Price DOUBLE);
