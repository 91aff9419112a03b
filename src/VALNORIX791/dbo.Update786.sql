-- Update der VALNORIX-Datenbank auf Version 7.86
ALTER TABLE dbo.tabKonto ADD Gesperrt BIT NULL;
GO
UPDATE dbo._tabVersion SET DBVersion = N'7.86';
GO
