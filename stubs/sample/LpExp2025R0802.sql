-- Sample standing in for the installed estimating product's data (not the product's own):
-- the kit's February expense release.
CREATE TABLE HouteiFukuri (Big TEXT, Mdl TEXT, Sml TEXT, Rate DOUBLE);
INSERT INTO HouteiFukuri VALUES ('01', '01', '01', 11.2), ('01', '01', '02', 3.1);
