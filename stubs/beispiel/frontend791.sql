-- Example of the new frontend VALNORIX.accde 7.91 that the update folder ships: the same
-- parameters with their 7.91 version rows, and no connection yet.
CREATE TABLE _tabSystemparameter (Parametername VARCHAR(255) PRIMARY KEY, Parameterwert VARCHAR(255));
INSERT INTO _tabSystemparameter VALUES ('SQLServer', '');
INSERT INTO _tabSystemparameter VALUES ('Version', '7.91');
INSERT INTO _tabSystemparameter VALUES ('VersionFuerUpdate', '7.91');
INSERT INTO _tabSystemparameter VALUES ('VersionsDatum', '12.12.2019');
INSERT INTO _tabSystemparameter VALUES ('Firmenname', '');
INSERT INTO _tabSystemparameter VALUES ('Exportpfad', '');
CREATE TABLE _tabVerbindungen (DBName VARCHAR(255), VerbindungOLEDB VARCHAR(255), VerbindungODBC VARCHAR(255), Freigegeben BIT, SQLDBName VARCHAR(255), SQLServer VARCHAR(255), SQLPW VARCHAR(255));
