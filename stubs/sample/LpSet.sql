-- Sample standing in for the installed estimating product's data (not the product's own):
-- an installation's LpSet.mdb, settings.
CREATE TABLE Version (Ver TEXT, Comment TEXT);
INSERT INTO Version VALUES ('2025,1,0', '');
CREATE TABLE Environ (ID INTEGER, SetName TEXT);
INSERT INTO Environ VALUES (60, '0'), (110, '2025年度');
CREATE TABLE Setting (Type INTEGER, Name TEXT, StrValue TEXT);
INSERT INTO Setting VALUES (1, '表示', '0');
