-- 028 iTaxLink: the job table a calling program fills (Drive.txt names this folder); the last row wins.
-- GlServer /proc/self/cwd/Data = the install's Data folder when started from the install folder.
CREATE TABLE IF NOT EXISTS Main (Glyear TEXT, Glcode TEXT, Glrep TEXT, Glcompany TEXT, GlServer TEXT, GlClient TEXT, Glstatus TEXT, SpInc NUMERIC);
INSERT INTO Main VALUES ('2021-22', 'L028', 'TAXA', 'Lakshmi Traders', '/proc/self/cwd/Data', 'Lakshmi', 'FIRM', 1);
