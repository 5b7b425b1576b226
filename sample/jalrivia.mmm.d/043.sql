-- 043 JsonReaderForiTax: JALRIVIA.mmm beside the exe, opened (not read) in SQL Server mode.
PRAGMA user_version = 43;
