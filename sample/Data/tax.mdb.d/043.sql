-- 043 JsonReaderForiTax: state names of the return's state codes (partners' and houses' addresses).
CREATE TABLE IF NOT EXISTS StateCode (Code TEXT, Nm TEXT);
INSERT INTO StateCode VALUES ('15', 'Karnataka'), ('19', 'Maharashtra');
