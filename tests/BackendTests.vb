''' <summary>
''' Drives the main window's backend update, data cleanup and backup buttons on the example machine,
''' then checks the database contents, message texts and log lines that result. Each test first
''' calls Anlegen, which rebuilds the example machine and resets some of the program's global
''' values. All tests but one then open a fresh window with Starten, inside a Dialoge block that
''' answers and records every message box so that a click never waits for a user. Assertions read
''' the SQLite files directly through Abfrage and the log through Log.
''' </summary>
Public Class BackendTests

    ''' <summary>
    ''' Tests compare the whole message list against this one text, so any extra box, such as an
    ''' error shown first, fails them.
    ''' </summary>
    Private Const Aktualisiert = "Die VALNORIX-Datenbank wurde auf Version 7.91 aktualisiert."

    <Fact>
    Public Sub UpdateBringtDieDatenbankAuf791UndDieIndexReorganisationFolgt()
        Anlegen()
        Using dialoge As New Dialoge
            Dim fenster = Starten()
            fenster.KPPDB.PerformClick()
            Assert.Equal({Aktualisiert}, dialoge.Meldungen)
            Assert.Equal({"7.91"}, Abfrage(Backend, "SELECT DBVersion FROM _tabVersion"))
            ' The column names are joined with commas, so the check only needs Gesperrt to appear
            ' somewhere among them.
            Assert.Contains("Gesperrt", String.Join(",", Abfrage(Backend, "SELECT name FROM pragma_table_info('tabKonto')")))
            ' After a successful update the button stays disabled; the failure test below checks
            ' that it stays enabled.
            Assert.False(fenster.KPPDB.Enabled)

            fenster.IndexReorg.PerformClick()
            ' The logged command line has a backslash before the update folder even on this
            ' machine, so the expected text is built by hand rather than with Path.Combine.
            Assert.Contains("SQL-Reorg-Befehl erfolgreich beendet: sqlcmd.exe -i """ & Path.GetDirectoryName(Application.ExecutablePath) & "\VALNORIX791\dbo.IndexReorg.sql""", Log())
        End Using
    End Sub

    <Fact>
    Public Sub EinSkriptDasSeineVersionNichtErreichtHaeltDasUpdateAn()
        Anlegen()
        ' Replaces the 7.90 script with one that only sets 7.89, so after this step the stored
        ' version stays below what the step expects.
        File.WriteAllText(Path.Combine(UpdateOrdner, "dbo.Update790.sql"), "UPDATE dbo._tabVersion SET DBVersion = N'7.89';")
        Using dialoge As New Dialoge
            Dim fenster = Starten()
            fenster.KPPDB.PerformClick()
            Assert.Equal({"Das Update der VALNORIX-Datenbank auf Version 7.91 ist fehlgeschlagen, bitte informieren Sie Ihren Systemadministrator."}, dialoge.Meldungen)
            ' The update stops at the failing step: the database keeps 7.89 and no later script
            ' raises it.
            Assert.Equal({"7.89"}, Abfrage(Backend, "SELECT DBVersion FROM _tabVersion"))
            Assert.Contains("Update auf Version 7.90 fehlgeschlagen.", Log())
            Assert.True(fenster.KPPDB.Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub EineVersionMitEinerNachkommastelleGiltAlsErreicht()
        Anlegen()
        ' 7.2 has one decimal place, and the added script sets 7.3; the log line checked below
        ' reads it as 7.30, so one decimal place counts as tenths and not as a text differing from
        ' 7.30.
        Ausfuehren(Backend, "UPDATE _tabVersion SET DBVersion = '7.2'")
        Dim skript As String = Path.Combine(UpdateOrdner, "dbo.Update730.sql")
        File.WriteAllText(skript, "UPDATE dbo._tabVersion SET DBVersion = N'7.3';")
        Try
            Using dialoge As New Dialoge
                Starten().KPPDB.PerformClick()
                Assert.Equal({Aktualisiert}, dialoge.Meldungen)
            End Using
            Assert.Contains("Update auf Version 7.30 erfolgreich.", Log())
        Finally
            ' Anlegen copies files over the update folder but never removes any, so without this
            ' delete the extra script would stay for later tests.
            File.Delete(skript)
        End Try
    End Sub

    <Fact>
    Public Sub DieGespeicherteVerbindungWirdAuchOhneSchlusssemikolonOderSchluesselZerlegt()
        ' The frontend stores an older connection encoded, its entries in any order.
        For Each verbindung In {"Initial Catalog=KPP;User ID=kppuser;Password=Kpp2019", "User ID=kppuser;Password=Kpp2019;Initial Catalog=KPP"}
            Anlegen()
            ' Both entry lists end without a semicolon and order their keys differently; each must
            ' still lead to a successful backup and update.
            Ausfuehren(Frontend, "UPDATE _tabVerbindungen SET VerbindungOLEDB = '" & fVS("Provider=SQLNCLI11;Data Source=localhost\VALNORIX;" & verbindung) & "'")
            Using dialoge As New Dialoge
                Dim fenster = Starten()
                fenster.Datensichern.PerformClick()
                Dim sicherung As Datensicherung = Global.UpdateVALNORIX_Local.My.MyProject.Forms.Datensicherung
                ' The path is set before clicking, since an empty path only brings up a prompt, as
                ' the backup test below shows.
                sicherung.Datenpfad.Text = Ordner & "/Sicherungen"
                sicherung.Sicherung.PerformClick()
                fenster.KPPDB.PerformClick()
                Assert.Equal({"Die Sicherung der Altdaten war erfolgreich.", Aktualisiert}, dialoge.Meldungen)
            End Using
        Next

        Anlegen()
        ' Integrated Security with no User ID or Password: the assertions below expect an empty
        ' user and only the catalog name taken over.
        Ausfuehren(Frontend, "UPDATE _tabVerbindungen SET VerbindungOLEDB = 'Provider=SQLNCLI11;Data Source=localhost\VALNORIX;Initial Catalog=KPP;Integrated Security=SSPI'")
        Using New Dialoge
            Starten().KPPDB.PerformClick()
        End Using
        Assert.Equal("", gSQLUser)
        Assert.Equal("KPP", gSQLDBNAme)
    End Sub

    <Fact>
    Public Sub SqlcmdErhaeltDasPasswortAlsEinArgumentUndDasLogVerbirgtEs()
        Anlegen()
        Const Passwort = "Kpp 2019"
        File.AppendAllText(Path.Combine(Ordner, "sqlserver/VALNORIX/logins.txt"), "kppuser" & vbTab & Passwort & vbLf)
        LogDatei_Bereitstellen()
        ' ServerUpdate is called without the main window, so these globals are filled by hand
        ' here.
        gUrsprungsOLEDB = "Provider=SQLNCLI11;Data Source=localhost\VALNORIX;Initial Catalog=KPP;User ID=kppuser;Password=" & Passwort
        gUrsprungsServername = "localhost\VALNORIX"
        gSQLDBNAme = "KPP"
        gSQLUser = "kppuser"
        gSQLPasswort = Passwort
        Using dialoge As New Dialoge
            ServerUpdate()
            Assert.Equal({Aktualisiert}, dialoge.Meldungen)
        End Using
        Dim protokoll As String = Log()
        ' -S, -U and -d keep their quoted values, while -P is logged only as ***.
        Assert.Contains("-S ""localhost\VALNORIX"" -U ""kppuser"" -P *** -d ""KPP""", protokoll)
        Assert.DoesNotContain(Passwort, protokoll)
    End Sub

    <Fact>
    Public Sub DatenbereinigungEntferntDuplikateUndLegtDenIndexAn()
        Anlegen()
        Using dialoge As New Dialoge
            Dim fenster = Starten()
            Assert.True(fenster.Datenbereinigung.Enabled)
            fenster.Datenbereinigung.PerformClick()
            ' Cleanup that succeeds shows no message box at all.
            Assert.Empty(dialoge.Meldungen)
            ' Three rows remain, each with a different Kontonummer.
            Assert.Equal({"1|4000", "3|6000", "6|8000"}, Abfrage(Backend, "SELECT ID, Kontonummer FROM tabKonto ORDER BY ID"))
            ' A newly started window finds the cleanup already done and disables its button.
            Assert.False(Starten().Datenbereinigung.Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub SicherungSchreibtFrontendUndDatenbankInEinenNeuenOrdner()
        Anlegen()
        Using dialoge As New Dialoge
            Starten().Datensichern.PerformClick()
            Dim sicherung As Datensicherung = Global.UpdateVALNORIX_Local.My.MyProject.Forms.Datensicherung
            sicherung.Sicherung.PerformClick()
            ' A click with no path only brings up this prompt and writes nothing.
            Assert.Equal({"Bitte geben Sie den Pfad, an dem die Sicherungsdateien erstellt werden sollen."}, dialoge.Meldungen)

            sicherung.Datenpfad.Text = Ordner & "/Sicherungen"
            ' The target folder name is read from KPPVorVersion before the click, and the
            ' assertion below checks that it carries a date and time stamp.
            Dim ziel As String = Path.Combine(Ordner, "Sicherungen", sicherung.KPPVorVersion.Text)
            sicherung.Sicherung.PerformClick()
            Assert.Equal("Die Sicherung der Altdaten war erfolgreich.", dialoge.Meldungen.Last)
            Assert.Matches("^VALNORIX_Sicherung_\d{8}_\d{6}$", Path.GetFileName(ziel))
            ' The frontend copy and the .bak file are opened as SQLite databases and compared row
            ' by row with their sources.
            Assert.Equal(Abfrage(Frontend, "SELECT * FROM _tabSystemparameter"), Abfrage(Path.Combine(ziel, "VALNORIX.accde"), "SELECT * FROM _tabSystemparameter"))
            Assert.Equal(Abfrage(Backend, "SELECT * FROM tabKonto"), Abfrage(Path.Combine(ziel, "VALNORIX.bak"), "SELECT * FROM tabKonto"))
        End Using
    End Sub

End Class
