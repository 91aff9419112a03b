''' <summary>
''' Tests for the server entry form, which is reached by starting the main window with the stored
''' server name cleared and clicking KPPDB. Formular fills that form's name, user and password
''' fields, and the single Dialoge instance in each test collects every message shown. Server_suchen
''' reads the machine's server list and versions into the form, and InstallVALNORIX checks the
''' fields, sets the global connection values, updates the database and hides the form. Each test
''' calls Anlegen first to set up fresh data.
''' </summary>
Public Class ServerFormTests

    Private Function OhneServerStarten() As Setup
        ' The server parameter is blanked before Starten so the window starts without a configured
        ' server, and clicking KPPDB then needs the entry form.
        Ausfuehren(Frontend, "UPDATE _tabSystemparameter SET Parameterwert = '' WHERE Parametername = 'SQLServer'")
        Dim fenster = Starten()
        fenster.KPPDB.PerformClick()
        Return fenster
    End Function

    Private Function Formular(ByVal datenbank As String, ByVal benutzer As String, ByVal passwort As String) As VALNORIX
        ' As KPPDB_Click shows it; a closed form is a new default instance.
        Dim eingabe As VALNORIX = Global.UpdateVALNORIX_Local.My.MyProject.Forms.VALNORIX
        ' The form is shown before its fields are filled, so the Visible assertions in the tests
        ' see the state that the button handlers left behind.
        eingabe.Show()
        eingabe.DBName.Text = datenbank
        eingabe.DBBenutzer.Text = benutzer
        eingabe.DBPasswort.Text = passwort
        Return eingabe
    End Function

    <Fact>
    Public Sub ServerSuchenUndWeiterAktualisierenDieDatenbank()
        Anlegen()
        Using dialoge As New Dialoge
            OhneServerStarten()
            ' Messages from the start are dropped, so the assertions below see only what the form
            ' itself reports.
            dialoge.Meldungen.Clear()
            Dim eingabe = Formular("KPP", "kppuser", "Kpp2019")
            Assert.True(eingabe.Visible)
            ' The search must fill both the server name (machine name plus instance) and its
            ' version text, or installing below would be rejected.
            eingabe.Server_suchen.PerformClick()
            Assert.Equal(Environment.MachineName & "\VALNORIX", eingabe.MeineServer.Text)
            Assert.Equal("SQL Server 2016", eingabe.ServerVersion.Text)

            eingabe.InstallVALNORIX.PerformClick()
            Assert.Equal({"Die VALNORIX-Datenbank wurde auf Version 7.91 aktualisiert."}, dialoge.Meldungen)
            Assert.Equal({"7.91"}, Abfrage(Backend, "SELECT DBVersion FROM _tabVersion"))
            ' A successful update hides the form, while rejected input leaves it visible.
            Assert.False(eingabe.Visible)
        End Using
    End Sub

    <Fact>
    Public Sub EinServerOhneVersionsangabeWirdGefunden()
        Anlegen()
        ' An empty version file makes the search fall back to "Version unbekannt" in
        ' LocalServerVersions, without showing any message.
        File.WriteAllText(Path.Combine(Ordner, "sqlserver/VALNORIX/version.txt"), "")
        Using dialoge As New Dialoge
            OhneServerStarten()
            dialoge.Meldungen.Clear()
            Dim eingabe = Formular("KPP", "kppuser", "Kpp2019")
            eingabe.Server_suchen.PerformClick()
            Assert.Empty(dialoge.Meldungen)
            Assert.Equal(Environment.MachineName & "\VALNORIX", eingabe.MeineServer.Text)
            Assert.Equal("Version unbekannt", eingabe.LocalServerVersions.Text)
        End Using
    End Sub

    <Fact>
    Public Sub LeereFelderWerdenEinzelnAbgewiesen()
        Anlegen()
        Using dialoge As New Dialoge
            OhneServerStarten()
            dialoge.Meldungen.Clear()
            ' Tracing the clicks: the search with an empty database name gives the first message,
            ' and each later install click names the first field still empty, in the order server,
            ' version, database name, user, password, so filling one field per step gives six
            ' messages.
            Dim eingabe = Formular("", "", "")
            eingabe.Server_suchen.PerformClick()
            eingabe.InstallVALNORIX.PerformClick()
            eingabe.MeineServer.Text = "localhost\VALNORIX"
            eingabe.InstallVALNORIX.PerformClick()
            eingabe.ServerVersion.Text = "SQL Server 2016"
            eingabe.InstallVALNORIX.PerformClick()
            eingabe.DBName.Text = "KPP"
            eingabe.InstallVALNORIX.PerformClick()
            eingabe.DBBenutzer.Text = "kppuser"
            eingabe.InstallVALNORIX.PerformClick()
            Assert.Equal({"Bitte geben Sie den gewünschten Namen für die Datenbank des Auswahltools an.",
                          "Bitte geben Sie den Servernamen an.",
                          "Bitte geben Sie die Version des Servers an.",
                          "Bitte geben Sie den gewünschten Namen für die Datenbank des Auswahltools an.",
                          "Bitte geben Sie den gewünschten Namen für den SQL-Benutzer an.",
                          "Bitte geben Sie das gewünschte Passwort für den SQL-Benutzer an."}, dialoge.Meldungen)
            Assert.True(eingabe.Visible)
        End Using
    End Sub

    <Fact>
    Public Sub OhneGueltigeAnmeldungWirdKeinServerGefunden()
        Anlegen()
        Using dialoge As New Dialoge
            OhneServerStarten()
            dialoge.Meldungen.Clear()
            ' A wrong password makes the search find nothing, so it shows exactly one message and
            ' the server list stays empty.
            Dim eingabe = Formular("KPP", "kppuser", "falsch")
            eingabe.Server_suchen.PerformClick()
            Assert.StartsWith("Es wurde keine VALNORIX Datenbank auf erreichbaren SQL Servern gefunden.", dialoge.Meldungen.Single)
            Assert.Empty(eingabe.MeineServer.Items)
        End Using
    End Sub

    <Fact>
    Public Sub DerPortGehoertZumServerUndDieVersionWaehltDenProvider()
        Anlegen()
        Using dialoge As New Dialoge
            OhneServerStarten()
            ' Each pair maps a version text to the provider it must select, for example "SQL
            ' Server 2008 R2" gives SQLNCLI10.
            For Each fall In {({"SQL Server 2005", "SQLNCLI"}), ({"SQL Server 2008 R2", "SQLNCLI10"}), ({"SQL Server 2017", "SQLNCLI11"})}
                Dim eingabe = Formular("KPP", "kppuser", "Kpp2019")
                eingabe.MeineServer.Text = "localhost\VALNORIX"
                eingabe.Portnummer.Text = "1433"
                eingabe.ServerVersion.Text = fall(0)
                eingabe.InstallVALNORIX.PerformClick()
                Assert.Equal(fall(1), gProvider)
                ' The port is added after a comma in Data Source, but gUrsprungsServername keeps
                ' the bare server name.
                Assert.Equal("Provider=" & fall(1) & ";Data Source=localhost\VALNORIX,1433;Initial Catalog=KPP;User ID=kppuser;Password=Kpp2019", gUrsprungsOLEDB)
                Assert.Equal("localhost\VALNORIX", gUrsprungsServername)
            Next
            Assert.Equal("Die VALNORIX-Datenbank wurde auf Version 7.91 aktualisiert.", dialoge.Meldungen.Last)
        End Using
    End Sub

    <Fact>
    Public Sub JederGefundenenVersionWirdIhrSqlServerVorgeschlagen()
        Anlegen()
        Using dialoge As New Dialoge
            OhneServerStarten()
            Dim eingabe = Formular("", "", "")
            ' Both lists are filled in step, so selecting index i in MeineServer looks up the
            ' version at the same index, for example 10.50.4000.0 gives "SQL Server 2008 R2" and
            ' 14.0.3045.24 gives "SQL Server 2017".
            Dim versionen = {"10.0.6000.29", "10.50.4000.0", "11.0.7001.0", "13.0.5026.0", "14.0.3045.24"}
            For Each version In versionen
                eingabe.MeineServer.Items.Add("Server " & version)
                eingabe.LocalServerVersions.Items.Add(version)
            Next
            For i As Integer = 0 To versionen.Length - 1
                eingabe.MeineServer.SelectedIndex = i
                Assert.Equal({"SQL Server 2008", "SQL Server 2008 R2", "SQL Server 2012", "SQL Server 2016", "SQL Server 2017"}(i), eingabe.ServerVersion.Text)
            Next
        End Using
    End Sub

End Class
