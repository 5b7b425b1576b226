-- 018 AutoiTaxSync, SQL Server form: the customer's UID row (CustID 1801, APP code JX18).
ALTER TABLE Misc_Items ADD COLUMN Name2 TEXT;
ALTER TABLE Misc_Items ADD COLUMN Name3 TEXT;
ALTER TABLE Misc_Items ADD COLUMN amt2 NUMERIC;
INSERT INTO Misc_Items (Code, Name1, Name2) VALUES ('UID', '1801', 'JX18');
