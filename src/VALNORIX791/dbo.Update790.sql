-- Update der VALNORIX-Datenbank auf Version 7.90
CREATE TABLE dbo.tabKontoGruppe (ID INT NOT NULL PRIMARY KEY, Bezeichnung NVARCHAR(100) NULL);
GO
UPDATE dbo._tabVersion SET DBVersion = N'7.90';
GO
