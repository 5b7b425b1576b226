-- 025 iTaxImportIntimation: the received-mail records (type M_Recd) that the notices' filing updates.
CREATE TABLE IF NOT EXISTS misc_items (type TEXT, name1 TEXT, name2 TEXT, name3 TEXT, name4 TEXT, name5 TEXT, name6 TEXT, name7 TEXT, name8 TEXT, name9 TEXT, name10 TEXT, add1 TEXT, utn TEXT, amt1 NUMERIC, syn INTEGER);
