-- Update der VALNORIX-Datenbank auf Version 7.91
UPDATE dbo._tabVersion SET DBVersion = N'7.91';
GO
