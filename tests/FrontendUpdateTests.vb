Imports Microsoft.Win32

''' <summary>
''' Runs the frontend installation on the example machine and checks the parameters and connections
''' it takes over, the shortcuts it writes and their registry entries.
''' </summary>
Public Class FrontendUpdateTests

    ''' <summary>
    ''' The file name the update uses for the shortcut in both the desktop and the start menu.
    ''' </summary>
    Private ReadOnly Verknuepfung As String = "KPP Auswahltool SQL.lnk"

    <Fact>
    Public Sub FrontendUpdateUebernimmtDieAltenWerteUndErneuertDieVerknuepfungen()
        Anlegen()
        Using dialoge As New Dialoge
            Dim fenster = Starten()
            fenster.VALNORIX_Installation.PerformClick()
            ' The three messages must come in this order: the update first, then the desktop
            ' shortcut, then the start menu shortcut.
            Assert.Equal({"Die Anwendung VALNORIX 7.91 wurde aktualisiert.", "Desktop-Verknüpfung wurde aktualisiert", "Startmenü-Verknüpfung wurde aktualisiert"}, dialoge.Meldungen)
            Assert.False(fenster.VALNORIX_Installation.Enabled)
            Assert.Equal("Fertig", fenster.Abbrechen.Text)
        End Using
        ' Exportpfad, Firmenname and the other old values survive into the new frontend, while
        ' Version and VersionFuerUpdate become 7.91; ORDER BY 1 sorts by parameter name so that
        ' the list has a fixed order.
        Assert.Equal({"Exportpfad|D:\Export\KPP\", "Firmenname|Muster & Söhne GmbH", "SQLServer|KPP", "Version|7.91", "VersionFuerUpdate|7.91", "VersionsDatum|12.12.2019"},
                     Abfrage(Frontend, "SELECT * FROM _tabSystemparameter ORDER BY 1"))
        ' Neither the OLEDB form nor the ODBC form of the stored connection has a password part.
        Assert.Equal({"KPP|Provider=SQLNCLI11;Data Source=localhost\VALNORIX;Initial Catalog=KPP;User ID=kppuser|ODBC;Driver={SQL Server Native Client 11.0};Server=localhost\VALNORIX;Database=KPP;Uid=kppuser|True|KPP|localhost\VALNORIX"},
                     Abfrage(Frontend, "SELECT DBName, VerbindungOLEDB, VerbindungODBC, Freigegeben, SQLDBName, SQLServer FROM _tabVerbindungen"))

        Dim schluessel = Registry.LocalMachine.OpenSubKey(gKeyPathAT)
        ' Each case pairs a registry value name with the folder in which its shortcut is expected.
        For Each fall In {({"DesktopLink", Environment.GetEnvironmentVariable("PUBLIC") & "/Desktop"}), ({"StartmenuLink", Environment.GetEnvironmentVariable("ALLUSERSPROFILE") & "/Start Menu"})}
            Assert.Equal(fall(1) & "\" & Verknuepfung, schluessel.GetValue(fall(0)))
            Assert.Equal({"TargetPath=C:\Program Files\Microsoft Office\root\Office16\MSACCESS.EXE", "Arguments=""" & Path.GetDirectoryName(Frontend) & "\VALNORIX.accde""",
                          "WindowStyle=3", "IconLocation=" & Path.GetDirectoryName(Frontend) & "\VALNORIX.ico", "Description=KPP Auswahltool SQL"},
                         File.ReadAllLines(Path.Combine(fall(1), Verknuepfung)))
            ' The old shortcut named after version 7.85 must be gone from both places.
            Assert.False(File.Exists(Path.Combine(fall(1), "VALNORIX 7.85.lnk")))
        Next
        Assert.Contains("Startmenu-Verknüpfung wurde angelegt.", Log())
    End Sub

    <Fact>
    Public Sub EineAlteMdeWirdBevorzugtUndDanachEntfernt()
        Anlegen()
        Dim mde As String = Path.ChangeExtension(Frontend, "mde")
        ' Renaming leaves only the .mde as the old frontend; afterwards it is removed and its
        ' Firmenname appears in the new accde.
        File.Move(Frontend, mde)
        Ausfuehren(mde, "UPDATE _tabSystemparameter SET Parameterwert = 'Alte Mde GmbH' WHERE Parametername = 'Firmenname'")
        Using dialoge As New Dialoge
            Starten().VALNORIX_Installation.PerformClick()
            Assert.Contains("Die Anwendung VALNORIX 7.91 wurde aktualisiert.", dialoge.Meldungen)
        End Using
        Assert.False(File.Exists(mde))
        Assert.Equal({"Alte Mde GmbH|7.91"}, Abfrage(Frontend, "SELECT (SELECT Parameterwert FROM _tabSystemparameter WHERE Parametername = 'Firmenname'), (SELECT Parameterwert FROM _tabSystemparameter WHERE Parametername = 'Version')"))
    End Sub

    <Fact>
    Public Sub DieAlteVerbindungstabelleMitVidWirdPaarweiseZurueckgeschrieben()
        Anlegen()
        ' The older layout keeps one row per connection kind, told apart by VArt, and shares VID
        ' numbering; the assertion below expects the OLEDB and ODBC rows merged into one.
        Ausfuehren(Frontend, "DROP TABLE _tabVerbindungen; CREATE TABLE _tabVerbindungen (VID INTEGER, DBName VARCHAR(255), VArt VARCHAR(10), Verbindung VARCHAR(255), Freigegeben BIT);" &
                             "INSERT INTO _tabVerbindungen VALUES (1, 'KPP', 'OLEDB', 'Provider=SQLOLEDB;Data Source=ALT', 1), (2, 'KPP', 'ODBC', 'ODBC;Server=ALT', 1)")
        Using dialoge As New Dialoge
            Starten().VALNORIX_Installation.PerformClick()
            Assert.Contains("Die Anwendung VALNORIX 7.91 wurde aktualisiert.", dialoge.Meldungen)
        End Using
        Assert.Equal({"KPP|Provider=SQLOLEDB;Data Source=ALT|ODBC;Server=ALT|True|" & fVS("KPP") & "|" & fVS("KPP")},
                     Abfrage(Frontend, "SELECT DBName, VerbindungOLEDB, VerbindungODBC, Freigegeben, SQLDBName, SQLServer FROM _tabVerbindungen"))
    End Sub

    <Fact>
    Public Sub MehrVerbindungenAlsPlatzFragenNachUndDasUpdateGehtWeiter()
        Anlegen()
        ' A recursive CTE adds rows DB1 to DB21, more than the update reads without error.
        Ausfuehren(Frontend, "WITH RECURSIVE n(x) AS (SELECT 1 UNION ALL SELECT x + 1 FROM n WHERE x < 21) INSERT INTO _tabVerbindungen SELECT 'DB' || x, '', '', 0, '', '', '' FROM n")
        Using dialoge As New Dialoge
            Starten().VALNORIX_Installation.PerformClick()
            ' First a message about reading the old parameters, then one about the faulty update,
            ' yet the connection table is still written back afterwards.
            Assert.StartsWith("Beim Auslesen der alten Systemparameter ist ein Fehler aufgetreten.", dialoge.Meldungen(0))
            Assert.StartsWith("Das Update der Anwendung VALNORIX 7.91 ist fehlerhaft", dialoge.Meldungen(1))
        End Using
        Assert.Equal(21, Abfrage(Frontend, "SELECT DBName FROM _tabVerbindungen").Count)
    End Sub

    <Fact>
    Public Sub NurWennAuchDieAllgemeineVerknuepfungScheitertWirdDieDesBenutzersAngelegt()
        Anlegen()
        LogDatei_Bereitstellen()
        ' These calls do what the main window would otherwise do before the shortcut step; the
        ' install path needs its trailing backslash.
        GetMSAccessInformation()
        gInstallPfad = Path.GetDirectoryName(Frontend) & "\"
        Dim benutzer As String = Path.Combine(Environment.GetEnvironmentVariable("USERPROFILE"), "Desktop", Verknuepfung)
        Dim allgemein As String = Environment.GetEnvironmentVariable("PUBLIC")
        ' A folder in place of the old shortcut cannot be deleted as a file.
        Dim ordnerStattLink As String = Directory.CreateDirectory(Ordner & "/alt.lnk").FullName
        ' DesktopLink points at a folder, so removing the old shortcut as a file fails.
        Registry.LocalMachine.CreateSubKey(gKeyPathAT).SetValue("DesktopLink", ordnerStattLink)
        Using dialoge As New Dialoge
            Desktop_Verknuepfungen_aktualisieren()
            ' First run: the shared desktop still works, so only the public shortcut is written
            ' and none is written for the user.
            Assert.True(File.Exists(Path.Combine(allgemein, "Desktop", Verknuepfung)))
            Assert.False(File.Exists(benutzer))

            ' Points DesktopLink at the folder again before the second run.
            Registry.LocalMachine.CreateSubKey(gKeyPathAT).SetValue("DesktopLink", ordnerStattLink)
            ' A missing PUBLIC folder makes the shared shortcut fail as well; the variable is
            ' process-wide, so Finally restores it for later tests.
            Environment.SetEnvironmentVariable("PUBLIC", Ordner & "/fehlt")
            Try
                Desktop_Verknuepfungen_aktualisieren()
            Finally
                Environment.SetEnvironmentVariable("PUBLIC", allgemein)
            End Try
            Assert.True(File.Exists(benutzer))
            ' Both runs report the old shortcut's removal, one message each, which makes two in
            ' all.
            Assert.All(dialoge.Meldungen, Sub(m) Assert.StartsWith("Es gab Schwierigkeiten bei der Aktualisierung der Desktop-Verknüpfung.", m))
            Assert.Equal(2, dialoge.Meldungen.Count)
        End Using
    End Sub

End Class
