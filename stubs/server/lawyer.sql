-- Stand-in for the registration server's database lawyer (SQL Server, never reached): the tables
-- that the code's inserts write, made in <FOXTABLE_SERVERS>/lawyer.db; getdate() fills regtime.
CREATE TABLE [regcomp] ([id] INTEGER PRIMARY KEY AUTOINCREMENT, [compname] TEXT, [reguser] TEXT);
CREATE TABLE [lawyerinfo] ([id] INTEGER PRIMARY KEY AUTOINCREMENT, [lsname] TEXT, [lsmail] TEXT, [lsdh] TEXT, [lsdw] TEXT, [reguser] TEXT);
CREATE TABLE [reguser] ([id] INTEGER PRIMARY KEY AUTOINCREMENT, [username] TEXT, [pwd] TEXT, [email] TEXT, [lvsuo] TEXT, [regtime] DATETIME, [type] TEXT, [cid] TEXT);
