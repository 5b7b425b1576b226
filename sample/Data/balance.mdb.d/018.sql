-- 018 AutoiTaxSync: the hearing (CaseEnter/CaseProc), computation and history rows it syncs; REQU rows land in Misc_Items.
-- (Misc_Items as 025 makes it, which this file runs before, plus what 018 reads and writes.)
CREATE TABLE IF NOT EXISTS misc_items (type TEXT, name1 TEXT, name2 TEXT, name3 TEXT, name4 TEXT, name5 TEXT, name6 TEXT, name7 TEXT, name8 TEXT, name9 TEXT, name10 TEXT, add1 TEXT, utn TEXT, amt1 NUMERIC, syn INTEGER);
ALTER TABLE Misc_Items ADD COLUMN Code TEXT;
ALTER TABLE Misc_Items ADD COLUMN date1 DATE;
ALTER TABLE Misc_Items ADD COLUMN Syn INTEGER;
INSERT INTO Misc_Items (Type, date1, Name1, Name2, Name3) VALUES ('HISTORY', '2019-07-25', 'C1801', 'Return filed', 'ITR-1');
CREATE TABLE CaseEnter (u_ID INTEGER, C_ID INTEGER, Name TEXT, AssYear TEXT, Ward TEXT, UnderSection TEXT, HDATE DATE, HTIME TEXT, OffName TEXT,
  OffDesig TEXT, Fact TEXT, Locked BIT NOT NULL DEFAULT 0, Ldate DATE, Syn INTEGER);
INSERT INTO CaseEnter VALUES (1801, 1801, 'Kiran Desai', '2018-19', 'Ward 2(1)', '143(2)', '2019-09-16', '11:00', 'R. Iyer', 'ITO', 'Scrutiny', 1, '1900-01-01', NULL);
CREATE TABLE CaseProc (u_ID INTEGER, L_id INTEGER, Cdate DATE, Ctime TEXT, Ndate DATE, NTIME TEXT, Proceding TEXT, Syn INTEGER);
INSERT INTO CaseProc VALUES (1802, 1801, '2019-09-16', '11:00', NULL, '', 'Documents filed', 0);
CREATE TABLE Compu (code TEXT, salary NUMERIC, house NUMERIC, pgbp1 NUMERIC, pgbp2 NUMERIC, cap1 NUMERIC, cap2 NUMERIC, other NUMERIC, club NUMERIC,
  DED64 NUMERIC, gross NUMERIC, ded6a NUMERIC, income NUMERIC, agri NUMERIC, tax NUMERIC, rebate NUMERIC, surcharge NUMERIC, taxpayable NUMERIC,
  relief NUMERIC, interest NUMERIC, dividend NUMERIC, taxpaid NUMERIC, net NUMERIC, mat1 BIT NOT NULL DEFAULT 0, mat2 BIT NOT NULL DEFAULT 0,
  advance NUMERIC, tds NUMERIC, self NUMERIC, TCS NUMERIC, Syn INTEGER);
INSERT INTO Compu (code, salary, gross, income, tax, taxpayable, tds, net, mat1) VALUES ('C1801', 950000, 950000, 800000, 72500, 75400, 75400, 0, 1);
