-- Sample standing in for the installed estimating product's data (not the product's own):
-- the kit's April expense release.
CREATE TABLE Expenses (Big TEXT, Mdl TEXT, Name TEXT, Rate DOUBLE);
INSERT INTO Expenses VALUES ('01', '01', '共通仮設費', 10.8), ('01', '03', '一般管理費', 15.0);
CREATE TABLE ExpOption (Big TEXT, Mdl TEXT, Name TEXT, Rate DOUBLE);
INSERT INTO ExpOption VALUES ('01', '01', '補正', 1.2);
