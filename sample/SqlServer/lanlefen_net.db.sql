-- Per-package switches and customer registrations of the maker's server (045 ExternalIP, 017 customerinfo).
CREATE TABLE jalrivia_per (closed INT, packag TEXT, cityname TEXT, OPTI TEXT, Showtt INT);
INSERT INTO jalrivia_per VALUES (0, 'ITAX', 'Pune, Mumbai', 'CUST_DET', 0);
INSERT INTO jalrivia_per VALUES (0, 'ITAX', 'ALL', 'ITAX_APP', 2);
CREATE TABLE CustomerInfo (Sno INT, U_ID INT, FirmCompOLD TEXT, FirmComp TEXT, FCType TEXT, OwnerName TEXT, Add1 TEXT, Add2 TEXT, Add3 TEXT, Add4 TEXT, City TEXT, State TEXT, RegMobile TEXT, Ph1 TEXT, Ph2 TEXT, Ph3 TEXT, Ph4 TEXT, eMail TEXT, ContactPerSupp TEXT, ContactPerPh TEXT);
