-- Sample standing in for the installed estimating product's data (not the product's own):
-- an installation's LpSetMinPrice.mdb, minimum price settings.
CREATE TABLE Setting (Type INTEGER, Name TEXT, StrValue TEXT);
