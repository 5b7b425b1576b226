-- JALRIVIAMaster on the maker's SQL Server, read by 024 bravoTix's code check: the uploaded TDL version and the
-- audit clients' databases. No client row ships: no code passes the check on the sample data.
CREATE TABLE Misc (Type TEXT, Value1 TEXT);
INSERT INTO Misc VALUES ('TDLVersion', '5.2');
CREATE TABLE Audit_Master (M_Id INT, Client_Data_Name TEXT);
