-- 043 JsonReaderForiTax: business-code texts (type 3CD_B) for the nature-of-business rows.
CREATE TABLE IF NOT EXISTS suggest (type TEXT, Sno NUMERIC, status TEXT, ans TEXT);
INSERT INTO suggest VALUES ('3CD_B', 9001, 'Trading', 'Wholesale of textiles'), ('3CD_B', 16019, 'Services', 'Software consultancy');
