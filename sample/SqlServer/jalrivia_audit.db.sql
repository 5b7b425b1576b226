-- An audit client's SQL Server database as 024 bravoTix imports into it (JALRIVIA_Audit). No company or year row
-- ships, so no code passes the check; company C1's own views (Maacct_C1, Trvchr_C1: the company's rows of
-- Maacct/Trvchr, writable as SQL Server views are) and TrvchrC1 are here, as ClsDBA.Create_Tables makes them.
CREATE TABLE U_Company (C_id INT);
CREATE TABLE U_Ass_Year (T_Type TEXT, C_id INT, Ass_Yr TEXT, Code TEXT, Ass_From DATETIME, Ass_To DATETIME);
CREATE TABLE M_Misc (T_Type TEXT, Code TEXT, M_Desc TEXT, M_F1 TEXT);
CREATE TABLE Maacct (M_id INT, Code TEXT, Name TEXT, Type INT, Amount FLOAT, Amount1 FLOAT, POS INT, PosType TEXT, GSTIN TEXT);
CREATE TABLE Maacct2 (Name TEXT, POS INT, Code TEXT, Parent TEXT);
CREATE TABLE Maacct22 (Code TEXT, Name TEXT, Type TEXT, POS INT);
CREATE TABLE Trvchr (m_id INT, code TEXT, name TEXT, amount FLOAT, type INT, date1 DATETIME, vno INT, u_desc2 TEXT, V_Type TEXT, OrgVType TEXT,
  RefNo TEXT, RefDT DATETIME, PartyGSTIN TEXT, EnteredBy TEXT, Narr TEXT, OrgVno TEXT, POS INT, AccountID INT, VTypeMstr TEXT);
CREATE TABLE VoucherTypeLink (Code TEXT, V_Mstr TEXT, V_Tran TEXT);
CREATE TABLE AccDateWiseDetail (Code TEXT, AcID INT, Date1 DATETIME, AmtDr FLOAT, AmtCr FLOAT, DayTrans INT, AmtOp FLOAT, AmtClose FLOAT);
CREATE TABLE U_Misc (Code TEXT, T_Type TEXT, M_D1 DATETIME, M_ID INT, M_F1 FLOAT, M_F2 TEXT, M_Desc TEXT);
CREATE TABLE CentPlantSaleData (Code TEXT, Vno INT, VTypeMstr TEXT);
CREATE TABLE CentPlantPurData (Code TEXT, Vno INT, VTypeMstr TEXT);
CREATE TABLE AccSmry (Code TEXT, Name TEXT, AmtDr FLOAT, AmtCr FLOAT);
CREATE TABLE TallyData (Code TEXT, VoucherNo TEXT, ItemName TEXT, Rate FLOAT, Qty FLOAT);
CREATE TABLE ProcessTable (Proc_Comp TEXT);
CREATE TABLE setup (Code TEXT);
CREATE TABLE U_GSTR2 (Code TEXT);
CREATE TABLE ProcessRSF (Code TEXT);
CREATE TABLE StockMstr (Code TEXT);
CREATE TABLE TrvchrC1 (Code TEXT);
CREATE VIEW Maacct_C1 AS SELECT rowid AS rid, * FROM Maacct;
CREATE TRIGGER Maacct_C1_i INSTEAD OF INSERT ON Maacct_C1 BEGIN
  INSERT INTO Maacct (M_id, Code, Name, Type, Amount, Amount1, POS, PosType, GSTIN)
  VALUES (new.M_id, new.Code, new.Name, new.Type, new.Amount, new.Amount1, new.POS, new.PosType, new.GSTIN); END;
CREATE TRIGGER Maacct_C1_u INSTEAD OF UPDATE ON Maacct_C1 BEGIN
  UPDATE Maacct SET M_id = new.M_id, Code = new.Code, Name = new.Name, Type = new.Type, Amount = new.Amount, Amount1 = new.Amount1,
  POS = new.POS, PosType = new.PosType, GSTIN = new.GSTIN WHERE rowid = old.rid; END;
CREATE TRIGGER Maacct_C1_d INSTEAD OF DELETE ON Maacct_C1 BEGIN DELETE FROM Maacct WHERE rowid = old.rid; END;
CREATE VIEW Trvchr_C1 AS SELECT rowid AS rid, * FROM Trvchr;
CREATE TRIGGER Trvchr_C1_u INSTEAD OF UPDATE ON Trvchr_C1 BEGIN
  UPDATE Trvchr SET POS = new.POS, AccountID = new.AccountID, VTypeMstr = new.VTypeMstr WHERE rowid = old.rid; END;
CREATE TRIGGER Trvchr_C1_d INSTEAD OF DELETE ON Trvchr_C1 BEGIN DELETE FROM Trvchr WHERE rowid = old.rid; END;
