-- Sample standing in for the installed estimating product's data (not the product's own):
-- an installation's LpExp.mdb, expense rates.
CREATE TABLE Version (Ver TEXT, Comment TEXT);
INSERT INTO Version VALUES ('2025,1,0', '');
CREATE TABLE HouteiFukuri (Big TEXT, Mdl TEXT, Sml TEXT, Rate DOUBLE);
INSERT INTO HouteiFukuri VALUES ('01', '01', '01', 10.5);
CREATE TABLE Expenses (Big TEXT, Mdl TEXT, Name TEXT, Rate DOUBLE);
INSERT INTO Expenses VALUES ('01', '01', '共通仮設費', 10.0), ('01', '02', '現場管理費', 20.0);
CREATE TABLE ExpOption (Big TEXT, Mdl TEXT, Name TEXT, Rate DOUBLE);
INSERT INTO ExpOption VALUES ('01', '01', '補正', 1.0);
