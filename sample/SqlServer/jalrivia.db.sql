-- Client master of the maker's server (read by 045 ExternalIP and 017 customerinfo).
CREATE TABLE U_CodeMst (U_id INT, F_Name TEXT, C_Person TEXT, F_Add1 TEXT, F_Add2 TEXT, F_Add3 TEXT, F_City TEXT, F_Mobile TEXT, F_Phone1 TEXT, F_Phone2 TEXT, RMobile TEXT, RFixed TEXT, eMail TEXT);
INSERT INTO U_CodeMst VALUES (101, 'Sample Tax Consultants', 'R. Kumar', '12 Main Road', 'Shivaji Nagar', '', 'Pune', '9800000101', '020-2550101', '', '9800000102', '020-2550102', 'office@example.com');
