''' <summary>
''' A setup form for a local update. On load it writes a log, collects system and version
''' information, and fills the hint box with three global status texts. It enables data cleanup only
''' when the account-index check reports it missing. Its buttons start the client update, the
''' backend update, a backup form, an index reorganisation and the cleanup. The backend update reads
''' the database name, user and password out of the stored OLE DB connection string into globals
''' before it calls ServerUpdate. The log writer gLogW is shared: the backend update writes to it
''' and Cancel closes it.
''' </summary>
Public Class Setup
    Private strSetupPfad, strSetup As String
    Private Sub VALNORIX_Installation_Click(sender As Object, e As EventArgs) Handles VALNORIX_Installation.Click
        Call KPPUpdate()
    End Sub

    Private Sub Setup_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        ' Texte anpassen
        VALNORIX_Installation.Text = "&KPP Auswahltool SQL Version 7.91"
        Willkommen.Text = "Willkommen beim Update vom KPP Auswahltool SQL auf Version 7.91 (Lokale Installation)"
        Me.Text = "Update VALNORIX 7.91 (Lokale Installation) - Updateversion 7.91 vom 12.12.2019"

        Call LogDatei_Bereitstellen()

        ' Versionen auslesen
        Call GetMSAccessInformation()

        ' Pfade ermitteln
        Call System_pruefen()
        ' The hint box puts a blank line between each of the three texts. It is built after the
        ' checks above so that it shows what they found.
        Hinweise.Text = gServerText & vbCrLf & vbCrLf & gDBText & vbCrLf & vbCrLf & gClientText

        ' This is an exact string comparison. Any result other than "Nein", including an empty
        ' one, leaves the cleanup button disabled.
        If KontoIndexVorhanden() = "Nein" Then
            Hinweise.Text += vbCrLf & vbCrLf & "Der Index IX_Konto auf der Tabelle tabKonto fehlt. Bitte führen Sie NACH dem Update eine Datenbereinigung durch."
            Datenbereinigung.Enabled = True
        Else
            Datenbereinigung.Enabled = False
        End If

    End Sub

    Private Sub Abbrechen_Click(sender As Object, e As EventArgs) Handles Abbrechen.Click
        ' Errors from closing the log or from Shell are ignored, so the dialog is always shown and
        ' the form always closes.
        On Error Resume Next

        gLogW.Close()
        gLogFS.Close()

        If MsgBox("Updateprotokoll ansehen?", vbQuestion + vbYesNo, "VALNORIX Update") = vbYes Then
            Shell("notepad.exe " & gLogdatei, vbNormalFocus)
        End If

        Me.Close()

    End Sub

    Private Sub KPPDB_Click(sender As Object, e As EventArgs) Handles KPPDB.Click
        gLogW.WriteLine(vbCrLf & "[" & DateTime.Now.ToString & "]" & " VALNORIX-Backend wird aktualisiert...")

        ' Without an original server name, the VALNORIX form is opened instead of updating.
        If gUrsprungsServername = "" Then
            VALNORIX.Show()
            Exit Sub
        End If


        'SQL Connection ermitteln
        Dim strSQLServerPath As String
        Dim lngErsteZeichen, lngLetzeZeichen As Integer

        strSQLServerPath = gUrsprungsOLEDB

        ' A connection string of 15 characters or fewer skips all parsing and never reaches
        ' ServerUpdate.
        If Len(strSQLServerPath) > 15 Then

            ' InStr is 1-based and "Initial Catalog=" has 16 characters, so adding 15 points at
            ' the "=". For "Initial Catalog=KPP;" at position 1: start 16, ";" at 20, and Mid(17,
            ' 3) gives "KPP". A value at the end of the string runs to its end; a missing entry
            ' leaves the start at 15 and gives an empty value.
            lngErsteZeichen = InStr(strSQLServerPath, "Initial Catalog=", CompareMethod.Text)
            lngErsteZeichen = lngErsteZeichen + 15
            lngLetzeZeichen = InStr(lngErsteZeichen, strSQLServerPath, ";", CompareMethod.Text)
            ' With no closing semicolon, the end is set one past the last character, so Mid reads
            ' the value to the end of the string.
            If lngLetzeZeichen = 0 Then lngLetzeZeichen = Len(strSQLServerPath) + 1
            gSQLDBNAme = If(lngErsteZeichen = 15, "", Mid(strSQLServerPath, lngErsteZeichen + 1, lngLetzeZeichen - (lngErsteZeichen + 1)))
            gLogW.WriteLine("[" & DateTime.Now.ToString & "] Die VALNORIX-Datenbank heißt: " & gSQLDBNAme)

            ' "User ID=" has 8 characters, so adding 7 points at the "=". For "User ID=sa;" at
            ' position 1: start 8, ";" at 11, and Mid(9, 2) gives "sa". A missing entry leaves 7
            ' and gives an empty user.
            lngErsteZeichen = InStr(strSQLServerPath, "User ID=", CompareMethod.Text)
            lngErsteZeichen = lngErsteZeichen + 7
            lngLetzeZeichen = InStr(lngErsteZeichen, strSQLServerPath, ";", CompareMethod.Text)
            If lngLetzeZeichen = 0 Then lngLetzeZeichen = Len(strSQLServerPath) + 1
            gSQLUser = If(lngErsteZeichen = 7, "", Mid(strSQLServerPath, lngErsteZeichen + 1, lngLetzeZeichen - (lngErsteZeichen + 1)))
            gLogW.WriteLine("[" & DateTime.Now.ToString & "] Die VALNORIX-Datenbankuser heißt: " & gSQLUser)

            lngErsteZeichen = InStr(strSQLServerPath, "Password=", CompareMethod.Text)
            lngErsteZeichen = lngErsteZeichen + 8
            lngLetzeZeichen = InStr(lngErsteZeichen, strSQLServerPath, ";", CompareMethod.Text)
            If lngLetzeZeichen = 0 Then lngLetzeZeichen = Len(strSQLServerPath) + 1
            ' A password that is already known takes precedence over the one in the string. Unlike
            ' the name and the user, the password is not written to the log.
            If gUrsprungsPW.Length <> 0 Then ' Kennwort bereits ermittelt
                gSQLPasswort = gUrsprungsPW
            Else
                gSQLPasswort = If(lngErsteZeichen = 8, "", Mid(strSQLServerPath, lngErsteZeichen + 1, lngLetzeZeichen - (lngErsteZeichen + 1)))
            End If

            ' ServerUpdate runs only after gSQLDBNAme, gSQLUser and gSQLPasswort have been set
            ' above.
            Call ServerUpdate()
        End If


    End Sub

    Private Sub Datensichern_Click(sender As Object, e As EventArgs) Handles Datensichern.Click
        'Daten sichern
        Datensicherung.Show()
    End Sub


    Private Sub IndexReorg_Click(sender As Object, e As EventArgs) Handles IndexReorg.Click
        ' The reorganisation starts only on Yes; No leaves the database untouched.
        If MsgBox("Achtung, dieser Vorgang kann je nach Datenbank-Größe bis zu einer Stunde dauern! Bitte unterbrechen Sie den Vorgang nicht. Wollen Sie den Reorg wirklich jetzt durchführen?", vbYesNo) = vbYes Then
            Call IndexReorganisation()
        End If
    End Sub

    Private Sub Datenbereinigung_Click(sender As Object, e As EventArgs) Handles Datenbereinigung.Click
        ' DoppelteKonten bereinigen und Index anlegen
        If Datenbereinigen() <> "OK" Then
            MsgBox("Die Datenbereinigung war nicht erfolgreich, bitte kontaktieren Sie den Hersteller.", vbOKOnly, "VALNORIX Update")
        End If
    End Sub
End Class
