''' <summary>
''' Tests for the startup path: the system check that fills the main window's title, notes and
''' buttons and writes the log, the local versus remote check on stored connection strings, the
''' folder dialog used when the registry entry is missing, and the cancel path that opens the log.
''' Dialoge records messages and runs queued steps against the dialogs that appear.
''' </summary>
Public Class StartTests

    <Fact>
    Public Sub StartZeigtDieSystempruefungUndSchreibtDasLog()
        Anlegen()
        Using dialoge As New Dialoge
            Dim fenster = Starten()
            Assert.Equal("Update VALNORIX 7.91 (Lokale Installation) - Updateversion 7.91 vom 12.12.2019", fenster.Text)
            Assert.Contains("Die VALNORIX-Datenbank muss von Version 7.85 auf Version 7.91 aktualisiert werden.", fenster.Hinweise.Text)
            Assert.Contains("Das VALNORIX-Frontend muss von Version 7.85 auf Version 7.91 aktualisiert werden", fenster.Hinweise.Text)
            Assert.True(fenster.VALNORIX_Installation.Enabled)
            Assert.True(fenster.KPPDB.Enabled)
            ' The log file must lie under the Tmp folder.
            Assert.StartsWith(Environment.GetEnvironmentVariable("Tmp"), gLogdatei)
            Assert.Contains("Systemprüfung abgeschlossen", Log())
            Assert.Empty(dialoge.Meldungen)
        End Using
    End Sub

    <Fact>
    Public Sub EinEntfernterServerSperrtDieUpdatesDerPunktUndLocalNicht()
        ' Each name replaces "localhost" in the stored connections, and only ANDERER-SERVER counts
        ' as remote, so "." and "(local)" must keep both update buttons enabled and show no note.
        For Each server In {"ANDERER-SERVER", ".", "(local)"}
            Anlegen()
            Ausfuehren(Frontend, "UPDATE _tabVerbindungen SET VerbindungOLEDB = replace(VerbindungOLEDB, 'localhost', '" & server & "')")
            Dim lokal As Boolean = server <> "ANDERER-SERVER"
            Using dialoge As New Dialoge
                Dim fenster = Starten()
                Assert.Equal(Not lokal, fenster.Hinweise.Text.Contains("Bitte verwenden Sie die Netzwerkversion des Updates."))
                Assert.Equal(lokal, fenster.KPPDB.Enabled)
                Assert.Equal(lokal, fenster.VALNORIX_Installation.Enabled)
            End Using
        Next
    End Sub

    <Fact>
    Public Sub OhneRegistrierungFragtDerDialogNachDemFrontendordner()
        Anlegen()
        ' Deleting the registry key leaves Server_Auslesen without an install path, so it must ask
        ' for the folder through KPPNichtRegistriert.
        Microsoft.Win32.Registry.LocalMachine.DeleteSubKeyTree(gKeyPathAT)
        LogDatei_Bereitstellen()
        Dim ordner As String = Path.GetDirectoryName(Frontend)
        Using dialoge As New Dialoge
            ' Each queued step handles the next dialog in turn: a missing folder is rejected with
            ' one message, and then the real folder is accepted.
            dialoge.Schritte.Enqueue(Sub(f) Eingeben(f, ordner & "/fehlt"))
            dialoge.Schritte.Enqueue(Sub(f) Eingeben(f, ordner))
            Server_Auslesen()
            Assert.Equal({"Der angegebene Ordner existiert nicht, bitte ändern Sie Ihre Eingabe oder brechen Sie den gesamten Vorgang ab."}, dialoge.Meldungen)
            ' The accepted path gets a trailing backslash, and the client version is read from
            ' that folder.
            Assert.Equal(ordner & "\", gInstallPfad)
            Assert.Equal("7.85", gUrsprungsVersionClient)

            ' Cancelling the dialog clears the path and records that no frontend was found.
            dialoge.Schritte.Enqueue(Sub(f) CType(f, KPPNichtRegistriert).Abbruch.PerformClick())
            Server_Auslesen()
            Assert.Equal("", gInstallPfad)
            Assert.Equal("Frontendsuche beendet, kein Frontend gefunden", gClientText)
        End Using
    End Sub

    ''' <summary>
    ''' Types a path and confirms it with Button1, which is the dialog's accept button.
    ''' </summary>
    Private Sub Eingeben(ByVal dialog As KPPNichtRegistriert, ByVal ordner As String)
        dialog.KPPFrontendPfad.Text = ordner
        dialog.Button1.PerformClick()
    End Sub

    <Fact>
    Public Sub AbbrechenZeigtDasLogImEditor()
        Anlegen()
        Using dialoge As New Dialoge
            Dim fenster = Starten()
            fenster.Abbrechen.PerformClick()
            Assert.Equal({"Updateprotokoll ansehen?"}, dialoge.Meldungen)
        End Using
        Dim editor As String = Nothing
        ' Polls the /proc process list up to 100 times, 100 ms apart (about 10 seconds), for an
        ' editor whose command line names the log file.
        For versuch As Integer = 1 To 100
            editor = Directory.GetDirectories("/proc").Where(Function(d) Char.IsDigit(Path.GetFileName(d)(0))).FirstOrDefault(
                Function(d)
                    Try
                        Dim befehl = File.ReadAllText(d & "/cmdline")
                        Return befehl.Contains("notepad.exe") AndAlso befehl.Contains(Path.GetFileName(gLogdatei))
                    Catch
                        Return False
                    End Try
                End Function)
            If editor IsNot Nothing Then Exit For
            Threading.Thread.Sleep(100)
        Next
        Assert.NotNull(editor)
        ' The editor is ended so it does not outlive the test.
        Process.GetProcessById(CInt(Path.GetFileName(editor))).Kill()
    End Sub

End Class
