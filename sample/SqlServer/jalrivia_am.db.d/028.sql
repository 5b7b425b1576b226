-- 028 iTaxLink: Audit Manager data of company 28 (Lakshmi Traders), year code AM28 for 2021-2022.
CREATE TABLE IF NOT EXISTS U_Company (C_id INTEGER, C_Name TEXT);
INSERT INTO U_Company VALUES (28, 'Lakshmi Traders AM'), (29, 'Meena Stores AM');
CREATE TABLE IF NOT EXISTS U_Ass_Year (code TEXT, Ass_Yr TEXT, T_Type TEXT, c_id INTEGER);
INSERT INTO U_Ass_Year VALUES ('AM28', '2021-2022', 'ASS_YEAR', 28), ('AM27', '2020-2021', 'ASS_YEAR', 28);
CREATE TABLE IF NOT EXISTS U_a3cd (code TEXT, iTaxNo NUMERIC, iTaxValue TEXT);
INSERT INTO U_a3cd VALUES ('AM28', 5, '250000'), ('AM28', 12, 'Yes'), ('AM28', 0, 'not imported');
CREATE TABLE IF NOT EXISTS U_Account (code TEXT, T_Type TEXT, A_Id INTEGER, A_Type TEXT, A_Name TEXT, A_Key TEXT, A_pKey TEXT, A_Path TEXT,
  A_Exp INTEGER, A_Group INTEGER, A_Desc TEXT, A_Bal NUMERIC, A_pBal NUMERIC, A_Deb INTEGER, A_pDeb INTEGER, A_Order INTEGER,
  A_ImportName TEXT, a_format INTEGER, A_Merge INTEGER, A_Used INTEGER, a_tempcode TEXT);
INSERT INTO U_Account VALUES
 ('AM28','ACCOUNT',1,'Assets','Cash','1.0','1','',0,0,'',5000,4000,1,1,1,'',0,0,NULL,''),
 ('AM28','ACCOUNT',2,'Assets','Bank','1.1','1','',0,0,'',15000,9000,1,1,2,'',0,0,NULL,''),
 ('AM28','ACCOUNT',3,'Assets','Machinery','1.2','1','',0,0,'',40000,30000,1,1,3,'',0,0,NULL,''),
 ('AM28','ACCOUNT',4,'Assets','Stock','1.3','1','',1,0,'',8000,7000,1,1,4,'',0,0,NULL,''),
 ('AM28','ACCOUNT',1,'Liabilities','Capital','2.0','2','',0,0,'',50000,40000,0,0,1,'',0,0,NULL,''),
 ('AM28','ACCOUNT',2,'Liabilities','Creditors','2.1','2','',0,0,'',10000,8000,0,0,2,'',0,0,NULL,''),
 ('AM28','ACCOUNT',1,'Income','Income','3','','',1,1,'',0,0,0,0,1,'',0,0,NULL,''),
 ('AM28','ACCOUNT',2,'Income','Sales','3.0','3','',0,0,'',90000,80000,0,0,1,'',0,0,NULL,''),
 ('AM28','ACCOUNT',1,'Expenditure','Purchases','4.0','4','',0,0,'',60000,50000,1,1,1,'',0,0,NULL,'');
CREATE TABLE IF NOT EXISTS U_AMLink (code TEXT, slno INTEGER, A_ID INTEGER, A_Type TEXT);
INSERT INTO U_AMLink VALUES ('AM28',120,1,'Assets'), ('AM28',120,2,'Assets'), ('AM28',109,3,'Assets'), ('AM28',130,4,'Assets'),
 ('AM28',86,1,'Liabilities'), ('AM28',150,2,'Liabilities'), ('AM28',200,2,'Income'), ('AM28',201,4,'Income'), ('AM28',210,1,'Expenditure');
CREATE TABLE IF NOT EXISTS U_Capital (code TEXT, P_aid INTEGER, T_Type TEXT, p_clbal NUMERIC);
INSERT INTO U_Capital VALUES ('AM28', 1, 'Liabilities', 52000);
CREATE TABLE IF NOT EXISTS U_MDAGENERAL (Code TEXT, t_Type TEXT, G_TEXT1 TEXT, g_num3 NUMERIC, g_num4 NUMERIC);
INSERT INTO U_MDAGENERAL VALUES ('AM28', 'CLOSINGSTOCK', 'Goods', 8000, 7000);
CREATE TABLE IF NOT EXISTS u_misc (Code TEXT, T_Type TEXT, M_Id INTEGER, M_F1 TEXT);
INSERT INTO u_misc VALUES ('AM28', 'TRANSFER_CL', 4, 'Assets');
CREATE TABLE IF NOT EXISTS U_Setting (code TEXT, S_CL INTEGER);
INSERT INTO U_Setting VALUES ('AM28', 0);
CREATE TABLE IF NOT EXISTS U_ComAssets (Code TEXT, f_gross NUMERIC, f_dep NUMERIC, f_net NUMERIC, f_pgross NUMERIC, f_pdep NUMERIC, f_pnet NUMERIC);
INSERT INTO U_ComAssets VALUES ('AM28', 60000, 20000, 40000, 50000, 15000, 35000);
CREATE TABLE IF NOT EXISTS U_fassets_IT (code TEXT, t_type TEXT, f_name TEXT, f_opbal NUMERIC, f_pur1 NUMERIC, f_pur2 NUMERIC, f_sales NUMERIC,
  F_Dep NUMERIC, f_clbal NUMERIC, f_deprate NUMERIC, descrptn TEXT, f_sales1 NUMERIC, f_sales2 NUMERIC, f_dep1 NUMERIC, f_dep2 NUMERIC,
  f_add1 NUMERIC, f_add2 NUMERIC, f_block INTEGER);
INSERT INTO U_fassets_IT VALUES
 ('AM28','I','Plant',100000,20000,0,0,18000,102000,15,'',0,0,15000,3000,0,0,0),
 ('AM28','I','Car',100,20,0,150,0,0,15,'',150,0,0,0,0,0,1),
 ('AM28','I','Land',500000,0,0,0,0,500000,0,'',0,0,0,0,0,0,0);
