-- 009/022 open balance.mdb but read nothing from it.
PRAGMA user_version = 0;
