-- Example backend database KPP at version 7.85, run through the sqlcmd stand-in: accounts with
-- duplicates and no index IX_Konto, and the procedure that cleans them up.
CREATE TABLE dbo._tabVersion (DBVersion NVARCHAR(10) NULL);
INSERT INTO dbo._tabVersion (DBVersion) VALUES (N'7.85');
CREATE TABLE dbo.tabKonto (ID INT NOT NULL PRIMARY KEY, Kontonummer NVARCHAR(20) NOT NULL, Bezeichnung NVARCHAR(100) NULL);
INSERT INTO dbo.tabKonto (ID, Kontonummer, Bezeichnung) VALUES (1, N'4000', N'Umsatzerlöse');
INSERT INTO dbo.tabKonto (ID, Kontonummer, Bezeichnung) VALUES (2, N'4000', N'Umsatzerlöse');
INSERT INTO dbo.tabKonto (ID, Kontonummer, Bezeichnung) VALUES (3, N'6000', N'Materialaufwand');
INSERT INTO dbo.tabKonto (ID, Kontonummer, Bezeichnung) VALUES (4, N'6000', N'Materialaufwand');
INSERT INTO dbo.tabKonto (ID, Kontonummer, Bezeichnung) VALUES (5, N'6000', N'Materialaufwand');
INSERT INTO dbo.tabKonto (ID, Kontonummer, Bezeichnung) VALUES (6, N'8000', N'Bank');
GO
CREATE PROCEDURE dbo.spBereinigeDuplikateKonten AS
DELETE FROM dbo.tabKonto WHERE ID NOT IN (SELECT MIN(ID) FROM dbo.tabKonto GROUP BY Kontonummer);
CREATE UNIQUE INDEX IX_Konto ON dbo.tabKonto (Kontonummer);
GO
