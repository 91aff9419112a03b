-- Reorganisation der Indizes der VALNORIX-Datenbank
ALTER INDEX ALL ON dbo.tabKonto REORGANIZE;
GO
