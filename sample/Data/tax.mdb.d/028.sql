-- tax.mdb: 028 iTaxLink only opens it; 043 reads StateCode.
CREATE TABLE IF NOT EXISTS StateCode (Code TEXT, Nm TEXT);
