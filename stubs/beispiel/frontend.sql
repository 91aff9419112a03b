-- Example of the installed frontend VALNORIX.accde at version 7.85. The Access file is a SQLite
-- database in the stand-in (see stubs/StandIns/ADODB.vb). SQLPW holds the password Kpp2019 as
-- the frontend stores it, encoded with the program's own fVS.
CREATE TABLE _tabSystemparameter (Parametername VARCHAR(255) PRIMARY KEY, Parameterwert VARCHAR(255));
INSERT INTO _tabSystemparameter VALUES ('SQLServer', 'KPP');
INSERT INTO _tabSystemparameter VALUES ('Version', '7.85');
INSERT INTO _tabSystemparameter VALUES ('VersionFuerUpdate', '7.85');
INSERT INTO _tabSystemparameter VALUES ('VersionsDatum', '01.06.2019');
INSERT INTO _tabSystemparameter VALUES ('Firmenname', 'Muster & Söhne GmbH');
INSERT INTO _tabSystemparameter VALUES ('Exportpfad', 'D:\Export\KPP\');
CREATE TABLE _tabVerbindungen (DBName VARCHAR(255), VerbindungOLEDB VARCHAR(255), VerbindungODBC VARCHAR(255), Freigegeben BIT, SQLDBName VARCHAR(255), SQLServer VARCHAR(255), SQLPW VARCHAR(255));
INSERT INTO _tabVerbindungen VALUES ('KPP', 'Provider=SQLNCLI11;Data Source=localhost\VALNORIX;Initial Catalog=KPP;User ID=kppuser', 'ODBC;Driver={SQL Server Native Client 11.0};Server=localhost\VALNORIX;Database=KPP;Uid=kppuser', 1, 'KPP', 'localhost\VALNORIX', 'Jqo3/28');
