-- 028 iTaxLink: the AM link of company 'Lakshmi Traders' (SpInc 1) to AM company 28; Sec50 rows land in capital1.
CREATE TABLE IF NOT EXISTS Misc_Items (Code TEXT, Type TEXT, Name1 TEXT);
ALTER TABLE Misc_Items ADD COLUMN Name2 TEXT;
ALTER TABLE Misc_Items ADD COLUMN Am3 NUMERIC;
INSERT INTO Misc_Items (Type, Name1, Name2, Am3) VALUES ('AMLNK', '28', 'Lakshmi Traders', 1);
CREATE TABLE IF NOT EXISTS Capital1 (Code TEXT, Type TEXT, Name1 TEXT, Amt1 NUMERIC, Amt2 NUMERIC, Amt3 NUMERIC, Date1 TEXT);
