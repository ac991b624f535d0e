-- Schema and seed rows of update.mdb: the upgrade flags read by 004 (first row: type 'update'; type 'add').
CREATE TABLE [update] ([_Identify] INTEGER PRIMARY KEY AUTOINCREMENT, [updateflag] TEXT, [type] TEXT);
INSERT INTO [update] ([updateflag], [type]) VALUES ('0', 'update'), ('0', 'add');
