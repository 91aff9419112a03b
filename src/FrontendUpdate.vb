' Updates an installed Access frontend from the setup folder while keeping the settings stored
' inside the old copy. KPPUpdate drives the run. AlteInfosAuslesen first reads the system
' parameters and connection rows from the installed file into module arrays. The new frontend and
' icon are then copied over, and AlteInfosReinschreiben writes the saved values into the fresh
' copy. The counters i and k and the flag vVor60 carry the read results to the write step, so both
' functions must run in that order against the same gInstallPfad. Afterwards the desktop and start
' menu shortcuts are recreated, and progress and failures go to gLogW and the shared gFehler
' counter.
Imports ADODB
Imports Microsoft.Win32
Module FrontendUpdate
    Private strExportPfad As String
    Private strInstallierteDB As String
    Private strComputer As String
    Private strOfficepfad As String
    Private strValueName As String
    Private strValue As String
    Private objFSO As Object
    Private intstart As Integer
    Private vBackslash As Integer
    Private vPfad As String
    Private oConn As New Connection
    Private satz As Recordset
    ''' <summary>
    ''' Parallel arrays filled by AlteInfosAuslesen, where slot n holds one parameter's name and
    ''' value; a bound of (15) gives indexes 0 to 15.
    ''' </summary>
    Private pName(15) As String
    Private pWert(15) As String
    ''' <summary>
    ''' Per-connection arrays indexed by k. Only the slots that match the table structure found (old
    ''' or new) are filled; pVID is never written here.
    ''' </summary>
    Private pVID(20) As Integer
    Private pDBName(20) As String
    Private pVArt(20) As String
    Private pVerbindung(20) As String
    Private pVerbindungODBC(20) As String
    Private pFreigegeben(20) As Boolean
    Private pSQLDBname(20) As String
    Private pSQLServer(20) As String
    Private strUpdatePfad As String
    Private WshShell As Object, rk As RegistryKey
    Private Const OverwriteExisting = True
    Private strDesktop, strStartmenue As String
    ''' <summary>
    ''' i counts the saved parameters and k the saved connection rows; AlteInfosReinschreiben uses
    ''' both as loop bounds.
    ''' </summary>
    Private i, k As Integer
    ''' <summary>
    ''' Set when the old _tabVerbindungen starts with a VID column; it selects the paired write-back
    ''' in AlteInfosReinschreiben.
    ''' </summary>
    Private vVor60 As Boolean

    Public Sub KPPUpdate()

        'Fehler entgegennehmen
        On Error GoTo Err_KPPUpdate

        ' Reset so that only failures from this run decide the final message.
        gFehler = 0
        gLogW.WriteLine(vbNewLine & "[" & Date.Now.ToString() & "] VALNORIX-Frontendupdate...")


        ' A trailing backslash is added below so that file names can be appended directly to the
        ' path.
        strUpdatePfad = New System.IO.FileInfo(System.Windows.Forms.Application.ExecutablePath).DirectoryName & gInstallationsOrdner
        If Right(strUpdatePfad, 1) <> "\" Then
            strUpdatePfad = strUpdatePfad & "\"
        End If

        gLogW.WriteLine(vbNewLine & "[" & Date.Now.ToString() & "] Frontendsuche...")

        ' Must run before the copy, because the copy overwrites the file the old values are read
        ' from. The user may continue without the saved values.
        If AlteInfosAuslesen() = False Then
            If MsgBox("Beim Auslesen der alten Systemparameter ist ein Fehler aufgetreten." & vbNewLine & "Möchten Sie mit der Installation dennoch fortfahren?" & vbNewLine & "Möglicherweise müssen Sie sich beim Start der Anwendung neu mit dem Server verbinden.", vbYesNo) = vbNo Then
                Exit Sub
            End If
        End If

        PruefeOrdner(gInstallPfad, "Installationsordner")

        ' Stops before any file is touched when DateiIstGeoeffnet reports the frontend as open, so
        ' an in-use file is never replaced.
        If DateiIstGeoeffnet(gInstallPfad & "VALNORIX.accde") = True Then
            gLogW.WriteLine(vbNewLine & "[" & Date.Now.ToString() & "] Das Frontend ist aktuell geöffnet, das Update kann nicht durchgeführt werden.")
            MsgBox("VALNORIX ist aktuell geöffnet, das Update kann nicht durchgeführt werden. Bitte schießen Sie zunächst die Anwendung ")
            gFehler = gFehler + 1
            Exit Sub
        End If

        DateiKopieren(strUpdatePfad, gInstallPfad, "VALNORIX.accde")
        DateiKopieren(strUpdatePfad, gInstallPfad, "VALNORIX.ico")

        ' Runs only after the copy, so the values land in the new frontend.
        If AlteInfosReinschreiben() = False Then
            MsgBox("Beim Zurückschreiben der ursprünglich gesetzten Systemparameter ist ein Fehler aufgetreten." & vbNewLine & "Möglicherweise müssen Sie das Frontend neu mit dem Server verbinden.")
        End If

        If gFehler > 0 Then
            MsgBox("Das Update der Anwendung VALNORIX 7.91 ist fehlerhaft, bitte überprüfen Sie das Installationsprotokoll, das beim Schließen des Setups angezeigt wird.")
        Else
            MsgBox("Die Anwendung VALNORIX 7.91 wurde aktualisiert.")
            ' These controls are only changed on success, which leaves the install button usable
            ' after a failed run.
            Setup.VALNORIX_Installation.Enabled = False
            Setup.Abbrechen.Text = "Fertig"
        End If

        ' Shortcuts are refreshed whether or not the update reported errors.
        Desktop_Verknuepfungen_aktualisieren()
        Startmenu_Verknuepfungen_aktualisieren()

        Set_oConn_Nothing:
        oConn = Nothing

        ' Reading prefers the old .mde format when it exists; once its values are moved into the
        ' .accde, the leftover .mde is removed.
        If System.IO.File.Exists(gInstallPfad & "VALNORIX.mde") Then
            DateiLoeschen(gInstallPfad, "VALNORIX.mde")
        End If

        gLogW.WriteLine("[" & Date.Now.ToString() & "] VALNORIX-Frontendupdate beendet...")
        Exit Sub

' Any untrapped error ends here. It is logged only, with no message box and no gFehler increment,
' and the shortcut refresh and .mde removal are skipped.
Err_KPPUpdate:
        gLogW.WriteLine("[" & Date.Now.ToString() & "] Es ist ein Fehler bei der Aktualisierung des Frontends aufgetreten: " & Err.Number & " " & Err.Description)
    End Sub

    'Verknüpfungen anpassen
    Public Sub Desktop_Verknuepfungen_aktualisieren()
        ' Errors do not abort the sub. Err is never cleared here, so the check after Delete also
        ' sees an error raised earlier, for example while reading the registry.
        On Error Resume Next

        Dim intFehler As Integer = 0

        rk = Registry.LocalMachine.OpenSubKey(gKeyPathAT)

        If Not rk Is Nothing Then
            strDesktop = rk.GetValue("DesktopLink")
        Else
            strDesktop = ""
        End If

        ' A missing key or an empty DesktopLink value only logs, and no shortcut is recreated.
        If strDesktop = "" Then
            gLogW.WriteLine("[" & Date.Now.ToString() & "] Desktopverknüpfung in Registry nicht gefunden.")
        End If

        If strDesktop <> "" Then
            System.IO.File.Delete(strDesktop)
            If Err.Number <> 0 Then
                gLogW.WriteLine("[" & Date.Now.ToString() & "] Desktop-Verknüpfung konnte nicht gelöscht werden. Fehler: " & Err.Number & " " & Err.Description)
                gFehler = gFehler + 1
                intFehler = 1
            Else
                gLogW.WriteLine("[" & Date.Now.ToString() & "] Desktop-Verknüpfung wurde gelöscht.")
            End If
            ' intFehler adds the delete result (0 or 1) to the return value of
            ' VerknuepfungenAnlegen. Example: delete fails (1) and the first call returns 1,
            ' giving 2, so the per-user variant is tried. A clean delete with a return of 1 gives
            ' 1, so it is not tried.
            intFehler = intFehler + VerknuepfungenAnlegen("Desktop")
            If intFehler > 1 Then
                intFehler = intFehler + VerknuepfungenAnlegen("UserDesktop")
            End If
            If intFehler <> 0 Then
                MsgBox("Es gab Schwierigkeiten bei der Aktualisierung der Desktop-Verknüpfung." & vbNewLine & "Sie können das KPP Auswahltool SQL über die alte Verknüpfung starten," & vbNewLine & "sie ist jedoch möglicherweise nicht korrekt benannt. Bitte kontrollieren Sie das Installationsprotokoll.")
            Else
                MsgBox("Desktop-Verknüpfung wurde aktualisiert")
            End If
        End If
    End Sub

    Public Sub Startmenu_Verknuepfungen_aktualisieren()
        ' Mirrors the desktop routine, using the StartmenuLink value and the
        ' Startmenu/UserStartmenu variants.
        On Error Resume Next

        Dim intFehler As Integer = 0

        rk = Registry.LocalMachine.OpenSubKey(gKeyPathAT)

        If Not rk Is Nothing Then
            strStartmenue = rk.GetValue("StartmenuLink")
        Else
            strStartmenue = ""
        End If

        If strStartmenue = "" Then
            gLogW.WriteLine("[" & Date.Now.ToString() & "] Startmenüverknüpfung in Registry nicht gefunden.")
        End If

        If strStartmenue <> "" Then
            System.IO.File.Delete(strStartmenue)
            If Err.Number <> 0 Then
                gLogW.WriteLine("[" & Date.Now.ToString() & "] Startmenü-Verknüpfung konnte nicht gelöscht werden. Fehler: " & Err.Number & " " & Err.Description)
                gFehler = gFehler + 1
                intFehler = 1
            Else
                gLogW.WriteLine("[" & Date.Now.ToString() & "] Startmenü-Verknüpfung wurde gelöscht.")
            End If

            ' Same arithmetic as the desktop case: the user variant is tried only when the running
            ' total exceeds 1.
            intFehler = intFehler + VerknuepfungenAnlegen("Startmenu")
            If intFehler > 1 Then
                intFehler = intFehler + VerknuepfungenAnlegen("UserStartmenu")
            End If
            If intFehler <> 0 Then
                MsgBox("Es gab Schwierigkeiten bei der Aktualisierung der Startmenü-Verknüpfung." & vbNewLine & "Sie können das KPP Auswahltool SQL über die alte Verknüpfung starten," & vbNewLine & "sie ist jedoch möglicherweise nicht korrekt benannt. Bitte kontrollieren Sie das Installationsprotokoll.")
            Else
                MsgBox("Startmenü-Verknüpfung wurde aktualisiert")
            End If
        End If
    End Sub

    Public Function AlteInfosAuslesen() As Boolean   'speichert die alten Systemparameter und Verbindungsinformationen, um sie am Ende wieder reinschreiben zu können
        On Error GoTo Err_AlteInfosAuslesen
        AlteInfosAuslesen = False

        Dim pDatei As String
        Dim cn As New ADODB.Connection

        ' An .mde is opened with the Jet 4.0 provider and an .accde with ACE 12.0, so both install
        ' formats can be read.
        If System.IO.File.Exists(gInstallPfad & "VALNORIX.mde") Then
            pDatei = gInstallPfad & "VALNORIX.mde"
            cn.Open("provider=Microsoft.Jet.OLEDB.4.0;data source=" & pDatei)
        Else
            pDatei = gInstallPfad & "VALNORIX.accde"
            cn.Open("provider=Microsoft.ACE.OLEDB.12.0;data source=" & pDatei)
        End If

        ' Clears slots 0 to 14. Only the first i slots are read back later.
        For intIndex As Integer = 0 To 14
            pName(intIndex) = ""
            pWert(intIndex) = ""
        Next intIndex

        satz = cn.Execute("SELECT ParameterName, ParameterWert FROM _tabSystemparameter")
        'die Schleife liest die Parameterwerte aus der Access-Tabelle _tabSystemparameter aus
        i = 0
        While satz.EOF = False
            ' The version rows are skipped, so the new frontend keeps its own version values;
            ' every other row takes the next slot.
            If satz.Fields(0).Value.ToString = "Version" Or satz.Fields(0).Value.ToString = "VersionFuerUpdate" Or satz.Fields(0).Value.ToString = "VersionsDatum" Then
                satz.MoveNext()
            Else
                pName(i) = satz.Fields(0).Value.ToString
                pWert(i) = satz.Fields(1).Value.ToString
                gLogW.WriteLine("[" & Date.Now.ToString() & "] Auslesen Systemparameter - Parametername: " & pName(i) & " Parameterwert: " & pWert(i))
                i = i + 1
                satz.MoveNext()
            End If
        End While

        satz = cn.Execute("Select * from _tabVerbindungen")
        'die Schleife liest die Verbindungen aus der Access-Tabelle _tabVerbindungen aus
        k = 0
        ' The first column's name tells the table layouts apart. The old layout is queried again,
        ' sorted by DBName and Vart, so the rows belonging to one database sit next to each other.
        If satz.Fields(0).Name = "VID" Then        ' schaut nach, ob es sich um die alte (bis 6.0) Tabellenstruktur handelt
            vVor60 = True

            satz = cn.Execute("Select * from _tabVerbindungen order by DBName, Vart")
            While satz.EOF = False
                pDBName(k) = satz.Fields(1).Value.ToString
                pVArt(k) = satz.Fields(2).Value.ToString
                pVerbindung(k) = satz.Fields(3).Value.ToString
                pFreigegeben(k) = satz.Fields(4).Value.ToString
                ' Fields 5 and 6 may be absent in old tables. If reading them raises an error, fVS
                ' values are stored instead and normal error handling is restored.
                On Error Resume Next
                pSQLDBname(k) = satz.Fields(5).Value.ToString
                pSQLServer(k) = satz.Fields(6).Value.ToString
                If Err.Number <> 0 Then
                    pSQLDBname(k) = fVS("KPP")
                    pSQLServer(k) = fVS(gUrsprungsServer)
                End If
                Err.Clear()
                On Error GoTo Err_AlteInfosAuslesen
                gLogW.WriteLine("[" & Date.Now.ToString() & "] Auslesen Verbindungen - DBName: " & pDBName(k) & " Vart: " & pVArt(k) & " Verbindung: " & pVerbindung(k) & " Freigegeben: " & pFreigegeben(k) & " SQLDBName: " & pSQLDBname(k) & " SQLServer: " & pSQLServer(k))
                k = k + 1
                satz.MoveNext()
            End While
        Else
            vVor60 = False
            While satz.EOF = False
                ' The new layout is read by position: DBName, OLEDB connection, ODBC connection,
                ' Freigegeben, SQL database name, SQL server.
                pDBName(k) = satz.Fields(0).Value.ToString
                pVerbindung(k) = satz.Fields(1).Value.ToString
                pVerbindungODBC(k) = satz.Fields(2).Value.ToString
                pFreigegeben(k) = satz.Fields(3).Value.ToString
                pSQLDBname(k) = satz.Fields(4).Value.ToString
                pSQLServer(k) = satz.Fields(5).Value.ToString
                If Err.Number <> 0 Then
                    pSQLDBname(k) = fVS("KPP")
                    pSQLServer(k) = fVS(gUrsprungsServer)
                End If
                Err.Clear()
                On Error GoTo Err_AlteInfosAuslesen
                gLogW.WriteLine("[" & Date.Now.ToString() & "] Auslesen Verbindungen - DBName: " & pDBName(k) & " Verbindung OLEDB: " & pVerbindung(k) & " Verbindung ODBC: " & pVerbindungODBC(k) & " Freigegeben: " & pFreigegeben(k) & " SQLDBName: " & pSQLDBname(k) & " SQLServer: " & pSQLServer(k))
                k = k + 1
                satz.MoveNext()
            End While
        End If
        cn.Close()
        AlteInfosAuslesen = True
        Exit Function

Err_AlteInfosAuslesen:
        gLogW.WriteLine("[" & Date.Now.ToString() & "] Fehler beim Auslesen der alten Systemparameter: " & Err.Number & " " & Err.Description)
        gFehler = gFehler + 1
        ' The connection is closed here too, so a failed read does not leave the old file open
        ' before it is overwritten.
        If cn.State = ObjectStateEnum.adStateOpen Then cn.Close()
        Exit Function
    End Function

    Public Function AlteInfosReinschreiben() As Boolean     'schreibt die alten Systemparameter und Verbindungsinformationen wieder in die Access-Datenbank
        On Error GoTo Err_AlteInfosReinschreiben
        AlteInfosReinschreiben = False

        Dim cn As New ADODB.Connection
        ' Always opens the .accde, the format that KPPUpdate has just copied.
        cn.Open("provider=Microsoft.ACE.OLEDB.12.0;data source=" & gInstallPfad & "VALNORIX.accde")

        satz = cn.Execute("Select Parametername, Parameterwert from _tabSystemparameter")

        For intParam As Integer = 0 To (i - 1)
            gLogW.WriteLine("[" & Date.Now.ToString() & "] Zurückschreiben Systemparameter - Parametername: " & pName(intParam) & " Parameterwert: " & pWert(intParam))
            ' Each saved value is written by name. A name missing from the new table updates no
            ' rows and raises no error.
            cn.Execute("Update _tabSystemparameter SET ParameterWert = '" & SqlText(pWert(intParam)) & "' WHERE Parametername='" & SqlText(pName(intParam)) & "';")
        Next

        If vVor60 = True Then
            'baut die Verbindungsinformationen in der Access-Tabelle _tabVerbindungen wieder auf
            For intVerb As Integer = 0 To (k - 1) Step 2
                gLogW.WriteLine("[" & Date.Now.ToString() & "] Zurückschreiben Verbindungen - DBName: " & pDBName(intVerb) & " Verbindung OLEDB: " & pVerbindung(intVerb + 1) & " Verbindung ODBC: " & pVerbindung(intVerb) & " Freigegeben: " & pFreigegeben(intVerb) & " SQLDBName: " & pSQLDBname(intVerb) & " SQLServer: " & pSQLServer(intVerb))
                ' Rows are appended with INSERT. Freigegeben goes in unquoted as its text form,
                ' True or False.
                cn.Execute("INSERT INTO _tabVerbindungen (DBName, VerbindungOLEDB, VerbindungODBC, Freigegeben, SQLDBName, SQLServer) VALUES ('" & SqlText(pDBName(intVerb)) & "', '" & SqlText(pVerbindung(intVerb + 1)) & "', '" & SqlText(pVerbindung(intVerb)) & "', " & pFreigegeben(intVerb) & ", '" & SqlText(pSQLDBname(intVerb)) & "', '" & SqlText(pSQLServer(intVerb)) & "')")
            Next
        Else
            'baut die Verbindungsinformationen in der Access-Tabelle _tabVerbindungen wieder auf
            For intVerb As Integer = 0 To (k - 1)
                gLogW.WriteLine("[" & Date.Now.ToString() & "] Zurückschreiben Verbindungen - DBName: " & pDBName(intVerb) & " Verbindung OLEDB: " & pVerbindung(intVerb) & " Verbindung ODBC: " & pVerbindungODBC(intVerb) & " Freigegeben: " & pFreigegeben(intVerb) & " SQLDBName: " & pSQLDBname(intVerb) & " SQLServer: " & pSQLServer(intVerb))
                cn.Execute("INSERT INTO _tabVerbindungen (DBName, VerbindungOLEDB, VerbindungODBC, Freigegeben, SQLDBName, SQLServer) VALUES ('" & SqlText(pDBName(intVerb)) & "', '" & SqlText(pVerbindung(intVerb)) & "', '" & SqlText(pVerbindungODBC(intVerb)) & "', " & pFreigegeben(intVerb) & ", '" & SqlText(pSQLDBname(intVerb)) & "', '" & SqlText(pSQLServer(intVerb)) & "')")
            Next
        End If

        AlteInfosReinschreiben = True
        cn.Close()
        Exit Function

Err_AlteInfosReinschreiben:
        gLogW.WriteLine("[" & Date.Now.ToString() & "] Fehler beim Zurückschreiben der alten Systemparameter: " & Err.Number & " " & Err.Description)
        gFehler = gFehler + 1
        If cn.State = ObjectStateEnum.adStateOpen Then cn.Close()
        Exit Function
    End Function

    'verdoppelt Hochkommas, damit Werte sicher als Access-Textliteral eingesetzt werden
    Private Function SqlText(ByVal strWert As String) As String
        Return Replace(strWert, "'", "''")
    End Function
End Module
