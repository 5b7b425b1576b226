-- 025 iTaxImportIntimation: the assessee whose notices are filed (password: PAN + date of birth),
-- its returns per year and the status rows the notices fill in.
CREATE TABLE IF NOT EXISTS assessee (PAN TEXT, D_O_B DATE, company INTEGER, comp_name TEXT, U_Group TEXT, l_ayear TEXT);
ALTER TABLE assessee ADD COLUMN PAN TEXT;
ALTER TABLE assessee ADD COLUMN D_O_B DATE;
ALTER TABLE assessee ADD COLUMN company INTEGER;
ALTER TABLE assessee ADD COLUMN comp_name TEXT;
ALTER TABLE assessee ADD COLUMN U_Group TEXT;
ALTER TABLE assessee ADD COLUMN l_ayear TEXT;
ALTER TABLE assessee1 ADD COLUMN company INTEGER;
ALTER TABLE assessee1 ADD COLUMN ward TEXT;
ALTER TABLE assessee1 ADD COLUMN ward_no TEXT;
ALTER TABLE assessee1 ADD COLUMN ward_no1 TEXT;
ALTER TABLE assessee1 ADD COLUMN notreq INTEGER;
ALTER TABLE assessee1 ADD COLUMN status TEXT;
ALTER TABLE assessee1 ADD COLUMN ACK_Done INTEGER;
ALTER TABLE assessee1 ADD COLUMN ReType TEXT;
ALTER TABLE assessee1 ADD COLUMN autosync INTEGER;
ALTER TABLE Misc_Items ADD COLUMN Linking TEXT;
ALTER TABLE Misc_Items ADD COLUMN Name2 TEXT;
ALTER TABLE Misc_Items ADD COLUMN Name3 TEXT;
ALTER TABLE Misc_Items ADD COLUMN Name4 TEXT;
ALTER TABLE Misc_Items ADD COLUMN Name5 TEXT;
ALTER TABLE Misc_Items ADD COLUMN na2 TEXT;
ALTER TABLE Misc_Items ADD COLUMN na3 TEXT;
ALTER TABLE Misc_Items ADD COLUMN date1 DATE;
ALTER TABLE Misc_Items ADD COLUMN add1 TEXT;
ALTER TABLE Misc_Items ADD COLUMN add2 TEXT;
ALTER TABLE Misc_Items ADD COLUMN amt1 NUMERIC;
ALTER TABLE Misc_Items ADD COLUMN amt2 NUMERIC;
ALTER TABLE Misc_Items ADD COLUMN utn TEXT;
INSERT INTO assessee (PAN, D_O_B, company, comp_name, U_Group) VALUES ('AAAPM1234Q', '1975-03-05', 2501, 'Meera Pillai', 'Salaried');
INSERT INTO assessee1 (Code, Year, Pan, Comp_Name, company, ward, ward_no, ward_no1, notreq, status, ACK_Done, ReType)
  VALUES (2513, '2013-14', 'AAAPM1234Q', 'Meera Pillai', 2501, 'ITO Ward', '2', '(3)', 0, 'Filed', 0, 'Original');
INSERT INTO assessee1 (Code, Year, Pan, Comp_Name, company, ward, ward_no, ward_no1, notreq, status, ACK_Done, ReType)
  VALUES (2514, '2014-15', 'AAAPM1234Q', 'Meera Pillai', 2501, 'ITO Ward', '2', '(3)', 0, 'Filed', 0, 'Original');
INSERT INTO Misc_Items (Code, Type, Name1, Name4, add1, add2, na2, na3) VALUES (2514, 'MDA_STAT', '', '', 'ZALVERIX-1', '', 'Meera Pillai', '');
