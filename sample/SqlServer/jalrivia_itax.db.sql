-- JALRIVIA_iTAX, the maker's server that 018 AutoiTaxSync checks the APP code against and syncs to.
-- iTaxMaster: no row passes the activation check (JX18 has Start=0; JX18H is tied to drive serial 0, which no drive gives).
CREATE TABLE iTaxMaster (ClientCode TEXT, CustID INTEGER, Start INTEGER, linkcode TEXT, hdd TEXT);
INSERT INTO iTaxMaster VALUES ('JX18', 1801, 0, '', '');
INSERT INTO iTaxMaster VALUES ('JX18H', 1801, 1, 'JX18H', '0');
-- The synced copies of customer APP code JX18 (dates as the text the program sends).
CREATE TABLE C_JX18_Assessee (ClientCode TEXT, ClientID TEXT, status TEXT, title TEXT, f_name TEXT, m_name TEXT, l_name TEXT, father TEXT,
  add_r1 TEXT, add_r2 TEXT, add_r3 TEXT, add_r4 TEXT, pin_r TEXT, add_o1 TEXT, add_o2 TEXT, add_o3 TEXT, add_o4 TEXT, pin_o TEXT, comm INTEGER,
  tel_r1 NUMERIC, tel_r2 NUMERIC, tel_o1 NUMERIC, tel_o2 NUMERIC, fax TEXT, email TEXT, mobile NUMERIC, sex INTEGER, d_o_b TEXT, ward TEXT,
  ward_no TEXT, r_status TEXT, city_r TEXT, state_r TEXT, city_o TEXT, state_o TEXT, comp_name TEXT, name TEXT, name_status TEXT, pan TEXT,
  company INTEGER, pass TEXT, flag INTEGER, H_rebate INTEGER, a_status NUMERIC, fileno TEXT, f_ayear TEXT, l_ayear TEXT, Ward_no1 TEXT,
  NewType TEXT, UserName TEXT, Password TEXT, U_Group TEXT, Ver_PAN TEXT, TAN TEXT, Rem1 TEXT, eMail2 TEXT, Country_O TEXT, Country_R TEXT);
CREATE TABLE C_JX18_CaseEnter (ClientCode TEXT, ClientID TEXT, u_ID INTEGER, C_ID INTEGER, Name TEXT, AssYear TEXT, Ward TEXT, UnderSection TEXT,
  HDATE TEXT, HTIME TEXT, OffName TEXT, OffDesig TEXT, Fact TEXT, Locked INTEGER, Ldate TEXT);
CREATE TABLE C_JX18_CaseProc (ClientCode TEXT, ClientID TEXT, u_ID INTEGER, L_id INTEGER, Cdate TEXT, Ctime TEXT, Ndate TEXT, NTIME TEXT, Proceding TEXT);
CREATE TABLE C_JX18_misc_items_com (ClientCode TEXT, ClientID TEXT, na2 TEXT, utn TEXT, code TEXT, type TEXT, name1 TEXT, name2 TEXT, amt1 NUMERIC,
  amt2 NUMERIC, name3 TEXT, name4 TEXT, name5 TEXT, linking TEXT, add1 TEXT, na4 TEXT, add2 TEXT, date1 TEXT);
CREATE TABLE C_JX18_Compu (ClientCode TEXT, ClientID TEXT, Code TEXT, salary NUMERIC, house NUMERIC, pgbp1 NUMERIC, pgbp2 NUMERIC, cap1 NUMERIC,
  cap2 NUMERIC, other NUMERIC, club NUMERIC, DED64 NUMERIC, gross NUMERIC, ded6a NUMERIC, income NUMERIC, agri NUMERIC, tax NUMERIC, rebate NUMERIC,
  surcharge NUMERIC, taxpayable NUMERIC, relief NUMERIC, interest NUMERIC, dividend NUMERIC, taxpaid NUMERIC, net NUMERIC, mat1 INTEGER,
  mat2 INTEGER, advance NUMERIC, tds NUMERIC, self NUMERIC, TCS NUMERIC);
-- Requests from the maker's site: 1 return wanted, 2 computation wanted, 3 already received.
CREATE TABLE C_JX18_ReqRC (ID INTEGER, CustCode TEXT, CustName TEXT, "Return" INTEGER, RecReturn INTEGER, Compu INTEGER, RecCompu INTEGER);
INSERT INTO C_JX18_ReqRC VALUES (1, 'A1801', 'Kiran Desai', 1, NULL, 0, NULL);
INSERT INTO C_JX18_ReqRC VALUES (2, 'A1802', 'Nisha Menon', 0, 0, 1, 0);
INSERT INTO C_JX18_ReqRC VALUES (3, 'A1803', 'Old Request', 1, 1, 1, 1);
