-- data\Temp.mdb: 020 XMLRead drops and recreates its tables from the ITR XML, so it starts empty.
PRAGMA user_version = 0;
