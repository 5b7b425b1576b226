-- 009/022 open JALRIVIA_iTaxBalance but read nothing from it.
PRAGMA user_version = 0;
