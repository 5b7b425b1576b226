-- 018 AutoiTaxSync: the customer's UID row (CustID 1801, APP code JX18), the assessee to sync and the
-- status/filing rows it sends. Yes/No columns are BIT NOT NULL DEFAULT 0, as Jet's never hold NULL.
ALTER TABLE Misc_Items ADD COLUMN Name2 TEXT;
ALTER TABLE Misc_Items ADD COLUMN Name3 TEXT;
ALTER TABLE Misc_Items ADD COLUMN Name4 TEXT;
ALTER TABLE Misc_Items ADD COLUMN Name5 TEXT;
ALTER TABLE Misc_Items ADD COLUMN na2 TEXT;
ALTER TABLE Misc_Items ADD COLUMN utn TEXT;
ALTER TABLE Misc_Items ADD COLUMN amt1 NUMERIC;
ALTER TABLE Misc_Items ADD COLUMN amt2 NUMERIC;
ALTER TABLE Misc_Items ADD COLUMN Linking TEXT;
ALTER TABLE Misc_Items ADD COLUMN add1 TEXT;
ALTER TABLE Misc_Items ADD COLUMN add2 TEXT;
ALTER TABLE Misc_Items ADD COLUMN date1 DATE;
ALTER TABLE Misc_Items ADD COLUMN Sno NUMERIC;
INSERT INTO Misc_Items (Code, Name1, Name2) VALUES ('UID', '1801', 'JX18');
INSERT INTO Misc_Items (Code, Type, Name1, Name4, amt1, Sno) VALUES ('C1801', 'JALRIVIA_STAT1', 'Filed', '2019-20', 1, NULL);
INSERT INTO Misc_Items (Code, Type, Name1, date1, Sno) VALUES ('C1801', 'FILING', '181234567250719', '2019-07-25', 1);
CREATE TABLE IF NOT EXISTS assessee (status TEXT, title TEXT, f_name TEXT, m_name TEXT, l_name TEXT, father TEXT, add_r1 TEXT, add_r2 TEXT,
  add_r3 TEXT, add_r4 TEXT, pin_r TEXT, add_o1 TEXT, add_o2 TEXT, add_o3 TEXT, add_o4 TEXT, pin_o TEXT, comm BIT NOT NULL DEFAULT 0,
  tel_r1 TEXT, tel_r2 TEXT, tel_o1 TEXT, tel_o2 TEXT, fax TEXT, email TEXT, mobile TEXT, sex BIT, d_o_b DATE, ward TEXT, ward_no TEXT,
  r_status TEXT, city_r TEXT, state_r TEXT, city_o TEXT, state_o TEXT, comp_name TEXT, name TEXT, name_status TEXT, pan TEXT, company INTEGER,
  pass TEXT, flag BIT NOT NULL DEFAULT 0, H_rebate BIT, a_status NUMERIC, fileno TEXT, f_ayear TEXT, l_ayear TEXT, Ward_no1 TEXT, NewType TEXT,
  UserName TEXT, Password TEXT, U_Group TEXT, Ver_PAN TEXT, TAN TEXT, Rem1 TEXT, eMail2 TEXT, Country_O TEXT, Country_R TEXT, Syn INTEGER);
INSERT INTO assessee (status, title, f_name, l_name, comm, mobile, d_o_b, comp_name, pan, company, flag, l_ayear, U_Group, Country_R)
  VALUES ('Individual', 'Mr', 'Kiran', 'Desai', 1, '9800001801', '1980-06-15', 'Kiran Desai', 'ABKPD1801K', 1801, 0, '2019-20', 'Salaried', 'INDIA');
