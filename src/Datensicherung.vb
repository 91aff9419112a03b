' Backs up an installation before it is replaced. The Load handler proposes a time-stamped folder
' name, and the user picks a base folder. The Sicherung click handler then copies the Access
' frontend file from the install path into that folder. Next it connects with the shared OLE DB
' connection string, reads the database name from it, and has SQL Server write a full backup into
' the same folder. The backend step runs only after the frontend copy reports success. Progress
' and failures go to the shared log writer, and the form closes itself except after a backend
' failure.
Imports System.IO
Public Class Datensicherung

    Private strDatenpfad As String

    ''' <summary>
    ''' Any error from the On Error statement onward jumps to FehlerKPPBack. That handler restores
    ''' the cursor, logs the error number and text, and closes the connection if it was opened,
    ''' while the form stays open.
    ''' </summary>
    Private Sub Sicherung_Click(sender As System.Object, e As System.EventArgs) Handles Sicherung.Click

        Dim cn As New ADODB.Connection

        ' An empty path stops here before anything is logged or copied. The check also keeps the
        ' Chars lookup below from indexing position -1.
        If Datenpfad.Text = "" Then
            MsgBox("Bitte geben Sie den Pfad, an dem die Sicherungsdateien erstellt werden sollen.")
            Datenpfad.Focus()
            Exit Sub
        End If

        KPPFunktionen.gLogW.WriteLine("[" & Date.Now.ToString & "] VALNORIX-Sicherung...")

        ' Appends a trailing backslash so the folder name and later file names can be joined by
        ' plain concatenation.
        If Datenpfad.Text.Chars(Len(Datenpfad.Text) - 1) <> "\" Then
            Datenpfad.Text = Datenpfad.Text & "\"
        End If

        ' Example: "D:\Sich\" plus "VALNORIX_Sicherung_05032019_140709" gives
        ' "D:\Sich\VALNORIX_Sicherung_05032019_140709\".
        strDatenpfad = Datenpfad.Text & KPPVorVersion.Text & "\"
        '   Ordner anlegen, falls nicht vorhanden
        KPPFunktionen.PruefeOrdner(strDatenpfad, "Sicherungsordner")
        KPPFunktionen.gLogW.WriteLine("[" & Date.Now.ToString & "] Frontendsuche...")

        KPPFunktionen.gLogW.WriteLine("[" & Date.Now.ToString & "] VALNORIX-Frontend wird kopiert...")
        Dim bolCopy As Boolean
        ' The .mde file is copied when present; otherwise the .accde name is passed without an
        ' existence check. The result of DateiKopieren decides whether the backend step runs.
        If File.Exists(KPPFunktionen.gInstallPfad & "VALNORIX.mde") Then
            bolCopy = KPPFunktionen.DateiKopieren(KPPFunktionen.gInstallPfad, strDatenpfad, "VALNORIX.mde")
        Else
            bolCopy = KPPFunktionen.DateiKopieren(KPPFunktionen.gInstallPfad, strDatenpfad, "VALNORIX.accde")
        End If

        If bolCopy = True Then
            Dim connstring As String
            Dim intPos1 As Integer
            Dim intPos2 As Integer
            Err.Clear()
            On Error GoTo FehlerKPPBack
            KPPFunktionen.gLogW.WriteLine("[" & Date.Now.ToString & "] VALNORIX-Frontend wurde nach " & strDatenpfad & " kopiert.")

            KPPFunktionen.gLogW.WriteLine("[" & Date.Now.ToString & "] Verbindung zum Server herstellen...")

            connstring = KPPFunktionen.gUrsprungsOLEDB

            ' The connection is read-only with a client cursor, and both timeouts are 600 seconds
            ' because the BACKUP command can run long.
            cn.CursorLocation = ADODB.CursorLocationEnum.adUseClient
            cn.Mode = ADODB.ConnectModeEnum.adModeRead
            cn.CommandTimeout = 600
            cn.ConnectionTimeout = 600

            cn.Open(connstring)

            KPPFunktionen.gLogW.WriteLine("[" & Date.Now.ToString & "] VALNORIX-Backend wird gesichert...")
            ' The wait cursor is reset both after the backup and in the error handler, since an
            ' error between here and there skips the normal reset.
            Me.Cursor = Cursors.WaitCursor

            ' Example: "Provider=SQLOLEDB;Initial Catalog=ABC;" puts "I" at 19, so intPos1 is 34
            ' (the "="). The ";" is at 38, so Mid(…, 35, 3) gives "ABC". A value at the end of the
            ' string runs to its end; a missing entry leaves intPos1 at 15 and gives an empty name.
            If Len(connstring) > 15 Then
                intPos1 = InStr(connstring, "Initial Catalog=", CompareMethod.Text)
                intPos1 = intPos1 + 15
                intPos2 = InStr(intPos1, connstring, ";", CompareMethod.Text)
                If intPos2 = 0 Then intPos2 = Len(connstring) + 1
                ' gSQLDBNAme is overwritten only when the string is longer than 15 characters;
                ' otherwise its earlier value stays and is used in the command below.
                KPPFunktionen.gSQLDBNAme = If(intPos1 = 15, "", Mid(connstring, intPos1 + 1, intPos2 - (intPos1 + 1)))
                KPPFunktionen.gLogW.WriteLine("[" & Date.Now.ToString & "] Die VALNORIX-Datenbank heißt: " & KPPFunktionen.gSQLDBNAme)
            End If

            ' SQL Server itself writes VALNORIX.bak, so the path must be valid as seen from the
            ' server, as the hint text in Load says. Closing brackets in the name and single
            ' quotes in the path are doubled so they stay inside their delimiters.
            cn.Execute("BACKUP DATABASE [" & Replace(KPPFunktionen.gSQLDBNAme, "]", "]]") & "] TO DISK= '" & Replace(strDatenpfad, "'", "''") & "VALNORIX.bak'", , )
            Me.Cursor = Cursors.Default
            KPPFunktionen.gLogW.WriteLine("[" & Date.Now.ToString & "] VALNORIX-Backend-Sicherung beendet. Gesichert auf: " & strDatenpfad)
            KPPFunktionen.gLogW.WriteLine("[" & Date.Now.ToString & "] VALNORIX-Sicherung beendet.")
            MsgBox("Die Sicherung der Altdaten war erfolgreich.")
            cn.Close()
            cn = Nothing
        Else
            MsgBox("Die Sicherung des Frontends war nicht erfolgreich. Bitte kontrollieren Sie das Installationsprotokoll")
        End If
        ' Reached after a successful backup or after a failed frontend copy; the error handler
        ' below ends without closing the form.
        Me.Close()
        Exit Sub
FehlerKPPBack:
        Me.Cursor = Cursors.Default
        MsgBox("Die Sicherung des Backends war nicht erfolgreich. Bitte kontrollieren Sie das Installationsprotokoll")
        KPPFunktionen.gLogW.WriteLine("[" & Date.Now.ToString & "] VALNORIX-Backend-Sicherung fehlerhaft." & Err.Number & " " & Err.Description)
        ' The state check skips Close when the failure came from Open itself.
        If cn.State = ADODB.ObjectStateEnum.adStateOpen Then cn.Close()
    End Sub

    Private Sub DataPath_Click(sender As System.Object, e As System.EventArgs) Handles DataPath.Click
        If FolderBrowserDialog1.ShowDialog() = DialogResult.OK Then
            Datenpfad.Text = FolderBrowserDialog1.SelectedPath
        End If
    End Sub

    Private Sub Abbruch_Click(sender As System.Object, e As System.EventArgs) Handles Abbruch.Click
        Me.Close()
    End Sub

    Private Sub Datensicherung_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load
        Dim strSuffix As String
        ' Example: at 14:07:09 on 5 March 2019 this gives "05032019_140709", which is appended to
        ' gVorversion to name the backup subfolder.
        strSuffix = Format(Date.Today.Day, "00") & Format(Date.Today.Month, "00") & Format(Date.Today.Year, "00") & "_" & Format(Date.Now.Hour, "00") & Format(Date.Now.Minute, "00") & Format(Date.Now.Second, "00")
        KPPVorVersion.Text = KPPFunktionen.gVorversion & "_" & strSuffix

        ' Uses gSQLDBNAme as it stands when the form loads, before Sicherung reads it again from
        ' the connection string.
        Hinweise.Text = "Bitte geben Sie den Ordner an, in dem die alte Version des Frontends " & vbCrLf & _
                        "und eine Sicherungsdatei der SQL Server Datenbank " & KPPFunktionen.gSQLDBNAme & " gespeichert werden sollen." & vbCrLf & _
                        "Wählen Sie hierzu einen Ort aus, der vom SQL Server aus erreichbar ist."
    End Sub
End Class
