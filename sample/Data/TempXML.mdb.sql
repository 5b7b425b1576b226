-- data\TempXML.mdb: 024 and 028 recreate its tables from the XML they read, so it starts empty.
PRAGMA user_version = 0;
