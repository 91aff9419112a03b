Imports System
Imports System.IO
Imports System.Data
Imports System.Text
Imports Microsoft.VisualBasic
Imports Microsoft.Win32

''' <summary>
''' Holds the update tool's shared state as module-level globals, along with the helper routines
''' that read and change it. LogDatei_Bereitstellen must run before any routine here that writes to
''' gLogW. Several routines log their failures and count them in gFehler instead of raising them.
''' </summary>
Module KPPFunktionen

    'Statusflags
    Public gFehler As Integer 'Gesamtzahl Fehler

    'Server mit VALNORIX
    Public gProvider As String
    Public gProviderODBC As String
    ''' <summary>
    ''' Built by Server_Vorhanden as a text list. Each found server is prefixed with vbCrLf, so a
    ''' non-empty list starts with a line break and an empty string means no server was found.
    ''' </summary>
    Public gAlleServer As String

    ''' <summary>
    ''' Full path of the log file, set by LogDatei_Bereitstellen inside the folder named by the Tmp
    ''' environment variable.
    ''' </summary>
    Public gLogdatei As String
    ''' <summary>
    ''' The numeric constant gAktuelleVersionInt is concatenated into the folder name, so changing
    ''' that constant changes this path. The value starts and ends with a backslash so it can be
    ''' placed directly between a root path and a file name.
    ''' </summary>
    Public gInstallationsOrdner As String = "\VALNORIX" & gAktuelleVersionInt & "\"
    Public gVorversion As String = "VALNORIX_Sicherung"

    ''' <summary>
    ''' Set from the registry by Server_Auslesen, which appends a trailing backslash if it is
    ''' missing. Later code appends file names directly to this path.
    ''' </summary>
    Public gInstallPfad As String 'Installationspfad VALNORIX
    ''' <summary>
    ''' Full path of MSACCESS.EXE, filled by GetMSAccessInformation. VerknuepfungenAnlegen uses it
    ''' as the shortcut target, so GetMSAccessInformation has to run first.
    ''' </summary>
    Public gAccessPfad As String
    Public gLogFS As FileStream
    ''' <summary>
    ''' Writer over gLogFS. LogDatei_Bereitstellen sets AutoFlush, so each logged line reaches the
    ''' file immediately.
    ''' </summary>
    Public gLogW As StreamWriter

    'Die Variablen für SQL User und Password
    Public gSQLUser As String
    Public gSQLDBNAme As String
    ''' <summary>
    ''' Together with gSQLUser, this is inserted verbatim into the connection string that
    ''' KPPVorhanden builds for every probed server.
    ''' </summary>
    Public gSQLPasswort As String
    ''' <summary>
    ''' Value of the system parameter 'SQLServer' read from the front-end file. Server_Auslesen also
    ''' uses it as the DBName key to find the stored connection row.
    ''' </summary>
    Public gUrsprungsServer As String
    ''' <summary>
    ''' The Data Source part of gUrsprungsOLEDB, extracted by Server_schon_Upgedatet. It is empty
    ''' when the connection string is too short to hold one.
    ''' </summary>
    Public gUrsprungsServername As String
    ''' <summary>
    ''' Complete OLE DB connection string. When the password is stored in a separate column, it is
    ''' decoded and appended as ";Password=...".
    ''' </summary>
    Public gUrsprungsOLEDB As String
    Public gUrsprungsODBC As String
    Public gUrsprungsVersion As String
    ''' <summary>
    ''' Front-end version string, or the literal "Keine Versionsangabe gefunden" when the parameter
    ''' is missing or NULL.
    ''' </summary>
    Public gUrsprungsVersionClient As String
    ''' <summary>
    ''' Password after fES has been applied. It is set to empty when the whole connection string was
    ''' stored in shifted form.
    ''' </summary>
    Public gUrsprungsPW As String

    ''' <summary>
    ''' User-facing texts built during the system check. gClientText is appended to with &amp;, so
    ''' its text accumulates if Server_Auslesen runs more than once.
    ''' </summary>
    Public gClientText As String
    Public gServerText As String
    Public gDBText As String


    '**********************************************************************************
    'Konstanten
    Public Const gProgrammkuerzel = "VALNORIX"
    ''' <summary>
    ''' Compared as a string against the versions read from the database and the front end,
    ''' character by character rather than numerically.
    ''' </summary>
    Public Const gVersion = "7.91"
    Public Const gAktuelleVersionInt = 791
    Public Const gSetupversion As String = " - Updateversion " & gVersion & " vom 12.12.2019"
    Public Const gInstArt As String = "(Lokale Installation)"

    'Konstanten für Registrierung
    Public Const gKeyPathAT As String = "SOFTWARE\LORDAVEX\KPPATSQL"
    Public Const gLinkName As String = "KPP Auswahltool SQL"
    ''' <summary>
    ''' Hive identifier in the form the WMI StdRegProv methods expect. It is only passed to
    ''' SetStringValue; Microsoft.Win32 registry access uses Registry.LocalMachine instead.
    ''' </summary>
    Public Const HKEY_LOCAL_MACHINE = &H80000002

    Public Const gAlterDBName = "KPP"

    ''' <summary>
    ''' Creates the log file and writer that every other routine writes to, so it must be called
    ''' before any of them.
    ''' </summary>
    Public Sub LogDatei_Bereitstellen()

        ' lHeute joins day, month, year, hour, minute and second without zero padding. For
        ' example, day 5 of month 3 at 9:07:04 gives "53", then the year, then "_974".
        Dim lHeute As String

        'Aktuelles Datum ermitteln
        lHeute = DateTime.Today.Day & DateTime.Today.Month & DateTime.Today.Year & "_" & (DateTime.Now.Hour).ToString & (DateTime.Now.Minute).ToString & (DateTime.Now.Second).ToString

        'das Logfile anlegen
        gLogdatei = System.Environment.GetEnvironmentVariable("Tmp") & "\VALNORIXUpdateLog_" & lHeute & ".txt"
        ' OpenOrCreate does not truncate. If a file with the same name exists, writing starts at
        ' its beginning and overwrites old content only as far as the new text reaches.
        gLogFS = New FileStream(gLogdatei, FileMode.OpenOrCreate, FileAccess.Write)
        gLogW = New StreamWriter(gLogFS)
        gLogW.AutoFlush = True
        ' The version and installation type in this header are literal text, independent of
        ' gVersion and gInstArt.
        gLogW.WriteLine("Updateprotokoll VALNORIX 7.91 (Lokale Installation) Updatestart: " & DateTime.Now)
    End Sub
    ''' <summary>
    ''' Returns True when the file has no read-only flag or the flag was removed. Returns False when
    ''' the file does not exist or changing its attributes throws.
    ''' </summary>
    Public Function RemoveWriteProtection(ByVal sFile As String) As Boolean
        Dim RetVal As Boolean = True

        gLogW.WriteLine("[" & DateTime.Now.ToString & "] Eventuellen Schreibschutz von Datei " & sFile & " entfernen.")
        If Not File.Exists(sFile) Then
            RetVal = False
            gLogW.WriteLine("[" & DateTime.Now.ToString & "] Datei " & sFile & " existiert nicht")
        Else
            Dim fiAttributes As FileInfo = New FileInfo(sFile)
            With fiAttributes
                Try
                    ' The bitwise And isolates the ReadOnly bit. Because that bit is known to be
                    ' set inside this branch, the Xor clears it and leaves all other attributes
                    ' unchanged.
                    If (.Attributes And FileAttributes.ReadOnly) > 0 Then
                        gLogW.WriteLine("[" & DateTime.Now.ToString & "] Datei " & sFile & " ist schreibgeschützt...")
                        .Attributes = .Attributes Xor FileAttributes.ReadOnly
                        gLogW.WriteLine("[" & DateTime.Now.ToString & "] Schreibschutz von Datei " & sFile & " entfernt.")
                    Else
                        gLogW.WriteLine("[" & DateTime.Now.ToString & "] Datei " & sFile & " ist nicht schreibgeschützt.")
                    End If
                Catch
                    RetVal = False
                    ' Inside a Catch block VB fills Err from the caught exception, so Number and
                    ' Description describe the failure that occurred.
                    gLogW.WriteLine("[" & DateTime.Now.ToString & "] Schreibschutz von Datei " & sFile & " konnte nicht entfernt werden. Fehler: " & Err.Number & " " & Err.Description)
                End Try
            End With
        End If
        RemoveWriteProtection = RetVal
    End Function

    ''' <summary>
    ''' Joins folder and file name by plain concatenation, so pWoher and pWohin must end with a
    ''' separator. For example, "C:\A\", "D:\B\" and "x.dll" copy C:\A\x.dll to D:\B\x.dll. Returns
    ''' True on success; any error returns False and increments gFehler.
    ''' </summary>
    Public Function DateiKopieren(ByVal pWoher As String, ByVal pWohin As String, ByVal pDatei As String) As Boolean
        On Error Resume Next 'Möglicher Fehler, wenn die Datei nicht vorhanden ist

        Dim sZiel As String
        Dim sQuelle As String
        gLogW.WriteLine("[" & DateTime.Now.ToString & "] Kopiere Datei " & pWoher & pDatei & " nach " & pWohin & pDatei & "...")
        sZiel = pWohin + pDatei
        sQuelle = pWoher + pDatei
        ' Passing True overwrites an existing target file instead of raising an error.
        File.Copy(sQuelle, sZiel, True)
        If Err.Number <> 0 Then
            gLogW.WriteLine("[" & DateTime.Now.ToString & "] Fehler beim Kopieren von Datei " & pDatei & " Fehler: " & Err.Number & " " & Err.Description)
            gFehler = gFehler + 1
            DateiKopieren = False
        Else
            gLogW.WriteLine("[" & DateTime.Now.ToString & "] Kopiere Datei " & pDatei & " abgeschlossen.")
            DateiKopieren = True
        End If
        ' Clearing Err keeps the copy error from leaking into later code. The write-protection
        ' step after this runs even when the copy failed, and its result does not change the
        ' return value.
        Err.Clear()

        'Eventuellen Schreibschutz prüfen und aufheben
        RemoveWriteProtection(sZiel)
    End Function

    ''' <summary>
    ''' Returns True only when the file exists and cannot be opened for exclusive read/write. Any
    ''' open failure counts, not just a lock held by another process. A missing file gives False.
    ''' </summary>
    Public Function DateiIstGeoeffnet(ByVal fullFilePath As String) As Boolean
        Dim result As Boolean
        ' FreeFile supplies an unused legacy VB file number for FileOpen.
        Dim fileNumber As Integer = FreeFile()

        result = False
        If File.Exists(fullFilePath) Then
            Try
                ' Try to open or create the specified file. 
                FileOpen(fileNumber, fullFilePath, OpenMode.Binary,
                  OpenAccess.ReadWrite, OpenShare.LockReadWrite)
            Catch ex As Exception
                ' The file is already being used by another process.
                result = True
            Finally
                ' Closing in Finally releases the handle after a successful probe open, so the
                ' check itself leaves the file unlocked.
                FileClose(fileNumber)
            End Try
        End If

        Return result

    End Function

    ''' <summary>
    ''' Uses the same concatenation rule as DateiKopieren, so pPfad must end with a separator.
    ''' File.Delete does not raise for a missing file in an existing folder, so that case is logged
    ''' and returned as success.
    ''' </summary>
    Public Function DateiLoeschen(ByVal pPfad As String, ByVal pDatei As String) As Boolean
        On Error Resume Next 'Möglicher Fehler, wenn die Datei nicht vorhanden ist

        Dim sZiel As String

        gLogW.WriteLine("[" & DateTime.Now.ToString & "] Lösche Datei " & pPfad & pDatei & "...")
        sZiel = pPfad + pDatei
        File.Delete(sZiel)
        If Err.Number <> 0 Then
            gLogW.WriteLine("[" & DateTime.Now.ToString & "] Fehler beim Löschen von Datei " & sZiel & " Fehler: " & Err.Number & " " & Err.Description)
            gFehler = gFehler + 1
            DateiLoeschen = False
        Else
            gLogW.WriteLine("[" & DateTime.Now.ToString & "] Lösche Datei " & pDatei & " abgeschlossen.")
            DateiLoeschen = True
        End If
        Err.Clear()

    End Function

    ''' <summary>
    ''' Expects pPfad to end with a separator, which is cut off before the existence test:
    ''' "C:\Prog\" becomes "C:\Prog". Missing parent folders are created too, because
    ''' CreateDirectory builds the whole chain. pOrdnerArt only appears in the log text.
    ''' </summary>
    Public Sub PruefeOrdner(ByVal pPfad As String, ByVal pOrdnerArt As String)
        On Error Resume Next

        Dim sOrdner As String

        sOrdner = Left(pPfad, Len(pPfad) - 1)

        'prüfen, ob der Ordner existiert, wenn nicht, erstellen
        If Not Directory.Exists(sOrdner) Then
            gLogW.WriteLine("[" & DateTime.Now.ToString & "] VALNORIX " & pOrdnerArt & " " & sOrdner & " ist nicht vorhanden, Ordner wird angelegt...")
            Directory.CreateDirectory(sOrdner)
            If Err.Number <> 0 Then
                gLogW.WriteLine("[" & DateTime.Now.ToString & "] VALNORIX " & pOrdnerArt & " " & sOrdner & " konnte nicht angelegt werden. Fehler: " & Err.Number & " " & Err.Description)
                gFehler = gFehler + 1
                Err.Clear()
            Else
                gLogW.WriteLine("[" & DateTime.Now.ToString & "] VALNORIX " & pOrdnerArt & " " & sOrdner & " wurde angelegt.")
            End If
        End If

    End Sub

    ''' <summary>
    ''' Returns the named-instance part of a server name, or the default instance name when there is
    ''' none. For "SRV\INST", lPos is 4 and Mid starts at position 5; Mid stops at the end of the
    ''' string, so the result is "INST".
    ''' </summary>
    Public Function FindInstance(ByVal pServer As String) As String
        Dim lPos As Integer
        ' InStr is 1-based and returns 0 when no backslash is present.
        lPos = InStr(1, pServer, "\")
        If lPos <> 0 Then
            FindInstance = Mid(pServer, (lPos + 1), (Len(pServer) - 1))
        Else
            FindInstance = "MSSQLSERVER"
        End If
    End Function

    ''' <summary>
    ''' Server_Auslesen must run before Server_schon_Upgedatet, because it fills gUrsprungsOLEDB,
    ''' which the second routine parses and connects with.
    ''' </summary>
    Public Sub System_pruefen()

        gLogW.WriteLine("[" & DateTime.Now.ToString & "] Systemprüfung...")
        Setup.Cursor = Cursors.WaitCursor
        Setup.Starttext.Text = "Systemkonfiguration wird überprüft, bitte warten...."
        Setup.Show()
        ' DoEvents lets the form paint the wait text before the blocking checks start. Disabling
        ' the form blocks user input until the checks finish.
        Application.DoEvents()
        Setup.Enabled = False

        Server_Auslesen()

        Server_schon_Upgedatet()

        Setup.Starttext.Text = "Hinweise zum Update:"
        Setup.Cursor = Cursors.Default
        Setup.Enabled = True
        gLogW.WriteLine("[" & DateTime.Now.ToString & "] Systemprüfung abgeschlossen" & vbCrLf)

    End Sub

    ''' <summary>
    ''' Decides whether the database needs an update. It parses the server name from
    ''' gUrsprungsOLEDB, accepts only local servers, reads the database version through
    ''' Pruefe_Version, and sets gServerText, gDBText and the Enabled state of Setup's two action
    ''' controls.
    ''' </summary>
    Public Sub Server_schon_Upgedatet()
        On Error Resume Next 'Möglicher Fehler, wenn der Pfad im Portal nicht existiert
        Dim lCON As New ADODB.Connection
        Dim lPos1 As Integer
        Dim lPos2 As Integer

        Dim DB As String

        gLogW.WriteLine("[" & DateTime.Now.ToString & "] Aktuelle Version der VALNORIX-Datenbank wird überprüft...")

        gLogW.WriteLine("[" & DateTime.Now.ToString & "] Verbindung zum Server herstellen...")
        DB = gUrsprungsOLEDB

        'Abschnitt auslesen
        If Len(DB) > 12 Then
            ' Adding 12, the length of "Data Source=", moves lPos1 to the first character of the
            ' value. CompareMethod.Text makes the search ignore case.
            lPos1 = InStr(DB, "Data Source=", CompareMethod.Text)
            lPos1 = lPos1 + 12
            lPos2 = InStr(lPos1, DB, ";", CompareMethod.Text) 'Ende des Abschnitts suchen
            If lPos2 > 0 Then
                ' For "Provider=SQLNCLI11;Data Source=SRV\INST;User ID=u", lPos1 points to "S" of
                ' SRV and lPos2 to the following ";", giving "SRV\INST".
                gUrsprungsServername = Mid(DB, lPos1, lPos2 - lPos1)
            Else
                ' This branch handles a Data Source that is the last entry with no closing
                ' semicolon; it takes the rest of the string.
                gUrsprungsServername = Mid(DB, lPos1, Len(DB) - lPos1 + 1)
            End If
            gLogW.WriteLine("[" & DateTime.Now.ToString & "] Die VALNORIX-Datenbank befindet sich auf dem Server: " & gUrsprungsServername)
            gServerText = "Die VALNORIX-Datenbank befindet sich auf dem Server: " & gUrsprungsServername
            ' A server counts as local when its name contains the computer name, "LOCALHOST" or
            ' "(LOCAL)", or when the part before the first backslash or comma is ".". For example,
            ' ".\SQLEXPRESS" splits to "." and counts as local.
            If UCase(gUrsprungsServername).Contains(UCase(My.Computer.Name)) Or UCase(gUrsprungsServername).Contains("LOCALHOST") Or UCase(gUrsprungsServername).Contains("(LOCAL)") Or gUrsprungsServername.Split("\"c, ","c)(0).Trim() = "." Then

            Else
                ' For a remote server, both action controls are disabled and no connection is
                ' attempted.
                gServerText = gServerText & vbCrLf & "Dieser Server befindet sich nicht auf dem lokalen Computer. Bitte verwenden Sie die Netzwerkversion des Updates."
                gLogW.WriteLine("[" & DateTime.Now.ToString & "] Der Server " & gUrsprungsServername & " befindet sich nicht auf dem lokalen Computer " & My.Computer.Name)
                Setup.KPPDB.Enabled = False
                Setup.VALNORIX_Installation.Enabled = False
                Exit Sub
            End If
        Else
            ' A string of 12 characters or fewer cannot hold a Data Source value, so the location
            ' is reported as unknown and no connection is tried.
            gUrsprungsServername = ""
            gLogW.WriteLine("[" & DateTime.Now.ToString & "] Der Standort der VALNORIX-Datenbank konnte nicht ermittelt werden.")
            gServerText = "Der Standort der VALNORIX-Datenbank konnte nicht ermittelt werden."
            Exit Sub
        End If

        lCON.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        lCON.Mode = ADODB.ConnectModeEnum.adModeRead
        lCON.CommandTimeout = 15
        lCON.ConnectionTimeout = 15
        ' This open only proves the server is reachable. Pruefe_Version opens its own second
        ' connection with the same string.
        lCON.Open(DB)
        If Err.Number <> 0 Then
            MsgBox("Der im VALNORIX-Frontend angegebene Server oder die Datenbank existiert nicht oder ist nicht erreichbar. Bitte stellen Sie sicher, dass die Angaben im aktuell installierten Frontend korrekt sind und versuchen Sie es erneut.")
            gLogW.WriteLine("[" & DateTime.Now.ToString & "] Verbindung zum Server fehlgeschlagen. Fehler: " & Err.Number & " " & Err.Description)
            Err.Clear()
        Else
            gLogW.WriteLine("[" & DateTime.Now.ToString & "] Verbindung zum Server hergestellt.")
            gUrsprungsVersion = Pruefe_Version()
            ' String comparison: a result of "0.0" from a failed version read is less than "7.91",
            ' so it leads to the update branch.
            If gVersion = gUrsprungsVersion Then
                gDBText = "Die VALNORIX-Datenbank ist bereits aktuell"
                Setup.KPPDB.Enabled = False
            ElseIf gVersion > gUrsprungsVersion Then
                gDBText = "Die VALNORIX-Datenbank muss von Version " & gUrsprungsVersion & " auf Version 7.91 aktualisiert werden."
                Setup.KPPDB.Enabled = True
            Else
                gDBText = "Die VALNORIX-Datenbank hat eine höhere Version als 7.91. Bitte informieren Sie Ihren Systemadministrator."
                Setup.KPPDB.Enabled = False
                Setup.VALNORIX_Installation.Enabled = False
            End If
            lCON.Close()
            lCON = Nothing

        End If

    End Sub


    ''' <summary>
    ''' Returns the DBVersion value from the first row of dbo._tabVersion, "0.0" when the connection
    ''' fails, and "Version fehlt" when the query returns no row.
    ''' </summary>
    Public Function Pruefe_Version() As String
        On Error Resume Next 'Möglicher Fehler, wenn der Pfad im Portal nicht existiert

        Dim lCON As New ADODB.Connection
        Dim lVersRS As ADODB.Recordset

        gLogW.WriteLine("[" & DateTime.Now.ToString & "] Aktuelle Version der VALNORIX-Datenbank auf SQL Server " & gUrsprungsServer & " wird überprüft...")

        gLogW.WriteLine("[" & DateTime.Now.ToString & "] Verbindung zum Server herstellen...")

        lCON.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        lCON.Mode = ADODB.ConnectModeEnum.adModeRead
        lCON.CommandTimeout = 15
        lCON.ConnectionTimeout = 15
        lCON.Open(gUrsprungsOLEDB)
        If Err.Number <> 0 Then
            MsgBox("Der im VALNORIX-Frontend angegebene Server oder die Datenbank existiert nicht oder ist nicht erreichbar. Bitte stellen Sie sicher, dass die Angaben im aktuell installierten Frontend korrekt sind und versuchen Sie es erneut.")
            gLogW.WriteLine("[" & DateTime.Now.ToString & "] Verbindung zum Server fehlgeschlagen. Fehler: " & Err.Number & " " & Err.Description)
            Err.Clear()
            Pruefe_Version = "0.0"
        Else
            gLogW.WriteLine("[" & DateTime.Now.ToString & "] Verbindung zum Server hergestellt.")
            gLogW.WriteLine("[" & DateTime.Now.ToString & "] Versionsnummer wird ausgelesen...")
            ' Only the first returned row is used, even if several rows have a non-NULL DBVersion.
            lVersRS = lCON.Execute("Select DBVersion from dbo._tabVersion where DBVersion is not NULL")

            If Err.Number <> 0 Then
                gLogW.WriteLine("[" & DateTime.Now.ToString & "] Version konnte nicht ausgelesen werden. Fehler: " & Err.Number & " " & Err.Description)
                ' If the query fails, the function result is never assigned and stays Nothing,
                ' which VB string comparison treats as an empty string.
                Err.Clear()
            Else
                If Not lVersRS.EOF Then
                    Pruefe_Version = lVersRS.Fields(0).Value.ToString
                    gLogW.WriteLine("[" & DateTime.Now.ToString & "] Versionsnummer ausgelesen: Aktuelle Version der KPP-Datenbank: " & Pruefe_Version)
                Else
                    Pruefe_Version = "Version fehlt"
                    gLogW.WriteLine("[" & DateTime.Now.ToString & "] Versionsnummer fehlt.")
                End If
            End If

            lCON.Close()
            lCON = Nothing

        End If

    End Function

    ''' <summary>
    ''' Selects the version entry at the same index as the chosen server, which assumes both lists
    ''' are filled in parallel as Server_Vorhanden does. It then maps the version text to an index
    ''' of pServerVersion from 0 to 4; unmatched versions leave that selection unchanged.
    ''' </summary>
    Public Sub SQLVersion_vorschlagen(ByVal pLocalServerVersions As ComboBox, ByVal pMeineServer As ComboBox, ByVal pServerVersion As ComboBox)
        pLocalServerVersions.SelectedIndex = pMeineServer.SelectedIndex

        If pLocalServerVersions.SelectedItem IsNot Nothing Then
            ' The first matching substring wins. For example, "13.0.5026.0" fails the first three
            ' tests and selects index 3.
            If pLocalServerVersions.SelectedItem.ToString.Contains("10.0") Then
                pServerVersion.SelectedIndex = 0
            ElseIf pLocalServerVersions.SelectedItem.ToString.Contains("10.5") Then
                pServerVersion.SelectedIndex = 1
            ElseIf pLocalServerVersions.SelectedItem.ToString.Contains("11.0") Then
                pServerVersion.SelectedIndex = 2
            ElseIf pLocalServerVersions.SelectedItem.ToString.Contains("13.0") Then
                pServerVersion.SelectedIndex = 3
            ElseIf pLocalServerVersions.SelectedItem.ToString.Contains("14.0") Then 'für SQL 2017
                pServerVersion.SelectedIndex = 4
            End If

        End If

    End Sub
    ''' <summary>
    ''' Lists the SQL Server instances found by network enumeration. Only servers where a login with
    ''' gSQLUser and gSQLPasswort succeeds are added, each to both lists in the same step. Returns
    ''' the same text as gAlleServer.
    ''' </summary>
    Public Function Server_Vorhanden() As String

        Dim sServer As String
        Dim sVersion As String
        Dim oDataSources As Sql.SqlDataSourceEnumerator
        Dim DataTable As DataTable
        Dim r As DataRow

        oDataSources = Sql.SqlDataSourceEnumerator.Instance
        DataTable = oDataSources.GetDataSources
        gAlleServer = ""
        ' Both lists are cleared together so that their indices stay aligned for
        ' SQLVersion_vorschlagen.
        VALNORIX.MeineServer.Items.Clear()
        VALNORIX.LocalServerVersions.Items.Clear()
        For Each r In DataTable.Rows
            Err.Clear()
            ' Uses enumerator columns 0, 1 and 3 (server name, instance name, version). "SRV" with
            ' instance "SQLEXPRESS" becomes "SRV\SQLEXPRESS"; an empty instance name leaves just
            ' "SRV".
            If r(1).ToString <> "" Then
                sServer = r(0).ToString & "\" & r(1).ToString
            Else
                sServer = r(0).ToString
            End If
            sVersion = r(3).ToString
            ' An empty version becomes "Version unbekannt", which Provider_Bestimmen handles like
            ' the newer versions.
            If Len(sVersion) = 0 Then sVersion = "Version unbekannt"
            If KPPVorhanden(sServer, Provider_Bestimmen(sVersion)) Then
                gLogW.WriteLine("[" & DateTime.Now.ToString & "] Server gefunden: " & sServer)
                gLogW.WriteLine("[" & DateTime.Now.ToString & "] Version gefunden: " & sVersion)
                gAlleServer = gAlleServer & vbCrLf & sServer
                VALNORIX.MeineServer.Items.Add(sServer)
                gLogW.WriteLine("[" & DateTime.Now.ToString & "] Server zu Auswahlliste hinzugefügt: " & sServer)
                VALNORIX.LocalServerVersions.Items.Add(sVersion)
                gLogW.WriteLine("[" & DateTime.Now.ToString & "] Version zu Auswahlliste hinzugefügt: " & sVersion)
            End If
        Next

        Server_Vorhanden = gAlleServer

        If gAlleServer <> "" Then
            gLogW.WriteLine("[" & DateTime.Now.ToString & "] Erreichbare Microsoft SQL Server gefunden:" & gAlleServer)
        Else
            gLogW.WriteLine("[" & DateTime.Now.ToString & "] Keine erreichbaren Microsoft SQL Server gefunden")
        End If

    End Function

    ''' <summary>
    ''' Chooses an OLE DB provider name from the server version text. It returns an empty string
    ''' when the matching Native Client is not registered or the version matches neither branch.
    ''' </summary>
    Public Function Provider_Bestimmen(ByVal pVersion As String) As String
        Dim strreturn As String = ""
        Dim bNeuInstalliert As Boolean = False

        ' The newer-version test runs first. "13.0.1601.5" contains "13" and yields SQLNCLI11 if
        ' it is registered; "10.0.1600.22" contains none of 11, 13 or 14 and falls through to the
        ' "10" branch.
        If pVersion.Contains("11") Or pVersion.Contains("13") Or pVersion.Contains("14") Or pVersion = "Version unbekannt" Then 'für SQL 2017
            bNeuInstalliert = NativeClient11NichtInstalliert()
            If bNeuInstalliert = False Then
                strreturn = "SQLNCLI11"
                gLogW.WriteLine("[" & DateTime.Now.ToString & "] Provider " & strreturn & " wird zur Verbindungsherstellung benutzt.")
            End If
        ElseIf pVersion.Contains("10") Then
            bNeuInstalliert = NativeClient10NichtInstalliert()
            If bNeuInstalliert = False Then
                strreturn = "SQLNCLI10"
                gLogW.WriteLine("[" & DateTime.Now.ToString & "] Provider " & strreturn & " wird zur Verbindungsherstellung benutzt.")
            End If
        End If

        Provider_Bestimmen = strreturn
    End Function

    ''' <summary>
    ''' Returns True when the Native Client 11.0 registry key cannot be opened, and False when it
    ''' exists. The lookup uses the registry view of the running process.
    ''' </summary>
    Public Function NativeClient11NichtInstalliert() As Boolean

        'For 64 bit machines
        Dim RegKeyValue As String = "SOFTWARE\Microsoft\Microsoft SQL Server Native Client 11.0\Currentversion"
        Dim bNeuInstalliert As Boolean

        Using key As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(RegKeyValue)
            If key IsNot Nothing Then
                bNeuInstalliert = False
            Else
                bNeuInstalliert = True
            End If
        End Using

        If bNeuInstalliert Then
            gLogW.WriteLine("[" & DateTime.Now.ToString & "] Native Client für SQL Server 2012 ist nicht installiert")
        Else
            gLogW.WriteLine("[" & DateTime.Now.ToString & "] Native Client für SQL Server 2012 ist installiert")
        End If

        NativeClient11NichtInstalliert = bNeuInstalliert

    End Function

    ''' <summary>
    ''' Same check as NativeClient11NichtInstalliert, for the Native Client 10.0 key.
    ''' </summary>
    Public Function NativeClient10NichtInstalliert() As Boolean

        'For 64 bit machines
        Dim RegKeyValue As String = "SOFTWARE\Microsoft\Microsoft SQL Server Native Client 10.0\Currentversion"
        Dim bNeuInstalliert As Boolean

        Using key As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(RegKeyValue)
            If key IsNot Nothing Then
                bNeuInstalliert = False
            Else
                bNeuInstalliert = True
            End If
        End Using

        If bNeuInstalliert Then
            gLogW.WriteLine("[" & DateTime.Now.ToString & "] Native Client für SQL Server 2008 ist nicht installiert")
        Else
            gLogW.WriteLine("[" & DateTime.Now.ToString & "] Native Client für SQL Server 2008 ist installiert")
        End If

        NativeClient10NichtInstalliert = bNeuInstalliert

    End Function


    Public Function fVS(ByVal strText As String) As String
        On Error Resume Next
        Dim strBuchstabe As String
        Dim intASCII As Integer

        Dim strNeuerText As String
        strNeuerText = ""
        Dim i As Integer
        For i = 1 To Len(strText)
            strBuchstabe = Mid(strText, i, 1)
            intASCII = Asc(strBuchstabe)
            If i Mod 2 = 0 Then
                intASCII = intASCII + 1
            Else
                intASCII = intASCII - 1
            End If
            ' Keeps codes in the range 1 to 255: a code of 256 wraps to 1, and a code of 0 wraps
            ' to 255.
            If intASCII > 255 Then intASCII = intASCII - 255
            If intASCII < 1 Then intASCII = 255 + intASCII
            strNeuerText = strNeuerText & Chr(intASCII)
        Next i
        fVS = strNeuerText
    End Function

    Public Function fES(ByVal strText As String) As String
        On Error Resume Next
        Dim strBuchstabe As String
        Dim intASCII As Integer

        Dim strNeuerText As String
        strNeuerText = ""
        Dim i As Integer
        For i = 1 To Len(strText)
            strBuchstabe = Mid(strText, i, 1)
            intASCII = Asc(strBuchstabe)
            If i Mod 2 <> 0 Then
                intASCII = intASCII + 1
            Else
                intASCII = intASCII - 1
            End If
            If intASCII > 255 Then intASCII = intASCII - 255
            If intASCII < 1 Then intASCII = 255 + intASCII
            strNeuerText = strNeuerText & Chr(intASCII)
        Next i
        fES = strNeuerText
    End Function

    ''' <summary>
    ''' Masks the value of Password or Pwd entries before logging, in any letter case. "Pwd =
    ''' x1;Server=a" becomes "Pwd=***;Server=a". Nothing is returned unchanged.
    ''' </summary>
    Private Function VerbindungOhnePasswort(ByVal pVerbindung As String) As String
        If pVerbindung Is Nothing Then Return pVerbindung
        Return System.Text.RegularExpressions.Regex.Replace(pVerbindung, "(Password|Pwd)\s*=[^;]*", "$1=***", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
    End Function


    ''' <summary>
    ''' Locates the front end through the registry and opens its local database file. From it, it
    ''' reads the server parameter, the matching connection row and the front-end version, then sets
    ''' the gUrsprungs* globals, gClientText and the install control.
    ''' </summary>
    Public Sub Server_Auslesen()

        Dim lCON As New ADODB.Connection
        Dim lVersRS As ADODB.Recordset
        Dim sQuelleString As String

        'Pfad auslesen
        On Error GoTo Fehler 'Möglicher Fehler, wenn Portal fehlt
        gLogW.WriteLine("[" & DateTime.Now.ToString & "] Frontendsuche...")

        Dim reg As Microsoft.Win32.RegistryKey
        ' If the key is missing, a modal dialog is shown and execution continues with whatever
        ' gInstallPfad already holds. An empty value leads to the "no front end found" branch.
        reg = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(gKeyPathAT)
        If Not reg Is Nothing Then
            gInstallPfad = reg.GetValue("InstallLocation")
        Else
            KPPNichtRegistriert.ShowDialog()
        End If

        If gInstallPfad <> "" Then
            gLogW.WriteLine("[" & DateTime.Now.ToString & "] Frontendsuche beendet, Fundort: " & gInstallPfad)
            ' Ensures a trailing backslash, so the file names below can be appended directly.
            If Right(gInstallPfad, 1) <> "\" Then
                gInstallPfad += "\"
            End If
            ' The .mde file is preferred and opened through Jet. Otherwise the .accde file is
            ' opened through ACE, which must be installed.
            If File.Exists(gInstallPfad & "VALNORIX.mde") Then
                sQuelleString = gInstallPfad + "VALNORIX.mde"
                lCON.Open("provider=Microsoft.Jet.OLEDB.4.0;data source=" & sQuelleString)
            Else
                sQuelleString = gInstallPfad & "VALNORIX.accde"
                lCON.Open("provider=Microsoft.ACE.OLEDB.12.0;data source=" & sQuelleString)
            End If
            lVersRS = lCON.Execute("Select Parameterwert from _tabSystemparameter where Parametername = 'SQLServer'")
            If Not lVersRS.EOF Then
                gUrsprungsServer = lVersRS.Fields(0).Value.ToString
                If gUrsprungsServer = "" Then
                    gLogW.WriteLine("[" & DateTime.Now.ToString & "] Kein Eintrag in den Systemparametern für die Verbindung zum Server gefunden.")
                    gDBText = "Im aktuellen Frontend ist kein Server eingetragen, der die VALNORIX-Datenbank enthält." & vbCrLf & _
                        "Es konnte daher nicht ermittelt werden, ob die VALNORIX-Datenbank aktualisiert werden muss." & vbCrLf & _
                            "Zum Aktualisieren müssen Sie den Server manuell angeben."
                Else
                    gLogW.WriteLine("[" & DateTime.Now.ToString & "] Verbindung zum Server gefunden: " & gUrsprungsServer)
                End If
            End If

            ' Switches to resume-next, so a missing row or column in the connection lookup does
            ' not jump to the error label.
            On Error Resume Next
            ' Single quotes in the server name are doubled so the literal stays valid; for example
            ' a'b becomes a''b.
            lVersRS = lCON.Execute("Select * from _tabVerbindungen where DBName = '" & Replace(gUrsprungsServer, "'", "''") & "'")
            If Not lVersRS.EOF Then
                gUrsprungsOLEDB = lVersRS.Fields("VerbindungOLEDB").Value.ToString
                ' A connection string containing "PROVIDER" is stored in plain text with the
                ' password in its own column. Otherwise, the whole string is stored in shifted
                ' form.
                If gUrsprungsOLEDB.ToUpper.Contains("PROVIDER") Then
                    gUrsprungsPW = lVersRS.Fields("SQLPW").Value.ToString
                    gUrsprungsPW = fES(gUrsprungsPW)
                    gUrsprungsODBC = lVersRS.Fields("VerbindungODBC").Value.ToString
                    gUrsprungsOLEDB = gUrsprungsOLEDB & ";Password=" & gUrsprungsPW
                Else
                    ' fES restores the shifted connection string; no separate password is appended
                    ' in this case.
                    gUrsprungsOLEDB = fES(gUrsprungsOLEDB)
                    gUrsprungsODBC = fES(gUrsprungsODBC)
                    gUrsprungsPW = ""
                End If
                gLogW.WriteLine("[" & DateTime.Now.ToString & "] Eingetragene Verbindung zum Server OLEDB: " & VerbindungOhnePasswort(gUrsprungsOLEDB))
                gLogW.WriteLine("[" & DateTime.Now.ToString & "] Eingetragene Verbindung zum Server ODBC: " & VerbindungOhnePasswort(gUrsprungsODBC))
            Else
                gLogW.WriteLine("[" & DateTime.Now.ToString & "] Verbindung zum Server nicht gefunden, die Verbindung ist nicht angelegt.")
            End If

            ' Switches back to jumping to the error label for the remaining queries.
            On Error GoTo Fehler 'Möglicher Fehler, wenn das Feld im Portal fehlt
            lVersRS = lCON.Execute("Select ParameterWert from _tabSystemparameter where Parametername = 'VersionFuerUpdate'")
            If Not lVersRS.EOF Then
                If Not IsDBNull(lVersRS.Fields(0).Value) Then
                    gUrsprungsVersionClient = lVersRS.Fields(0).Value.ToString
                Else
                    gUrsprungsVersionClient = "Keine Versionsangabe gefunden"
                End If
            Else
                gUrsprungsVersionClient = "Keine Versionsangabe gefunden"
            End If
            gLogW.WriteLine("[" & DateTime.Now.ToString & "] Version des Frontends: " & gUrsprungsVersionClient)

            If gUrsprungsVersionClient = "Keine Versionsangabe gefunden" Then
                gClientText = gClientText & "Das VALNORIX-Frontend muss auf Version 7.91 aktualisiert werden"
            Else
                ' String comparison against gVersion decides whether the front end is older, equal
                ' or newer.
                If gVersion > gUrsprungsVersionClient Then
                    gClientText = gClientText & "Das VALNORIX-Frontend muss von Version " & gUrsprungsVersionClient & " auf Version 7.91 aktualisiert werden"
                    Setup.VALNORIX_Installation.Enabled = True
                ElseIf gVersion = gUrsprungsVersionClient Then
                    gClientText = gClientText & "Das Frontend ist bereits aktuell"
                    Setup.VALNORIX_Installation.Enabled = False
                Else
                    gClientText = gClientText & "Das aktuelle Frontend hat eine höhere Version als 7.91. Bitte informieren Sie Ihren Systemadministrator."
                    Setup.VALNORIX_Installation.Enabled = False
                End If
            End If

            lVersRS.Close()
            lVersRS = Nothing
            lCON.Close()
            GC.Collect()
            lCON = Nothing

        Else
            gLogW.WriteLine("[" & DateTime.Now.ToString & "] Frontendsuche beendet, kein Frontend gefunden")
            gClientText = "Frontendsuche beendet, kein Frontend gefunden"
            Setup.VALNORIX_Installation.Enabled = False
        End If

        Exit Sub
' Reached on any error outside the resume-next section. It logs the error, counts it and closes
' the connection if open, without changing gClientText or the controls.
Fehler:
        gLogW.WriteLine("[" & DateTime.Now.ToString & "] Verbindung zum Server im Frontend konnte nicht ermittelt werden. Fehler: " & Err.Number & " " & Err.Description)
        gFehler = gFehler + 1
        If lCON.State = ADODB.ObjectStateEnum.adStateOpen Then lCON.Close()
    End Sub

    ''' <summary>
    ''' The connection string has no initial catalog, so this only checks that the server accepts
    ''' the login. It returns True when Open raised no error.
    ''' </summary>
    Public Function KPPVorhanden(ByVal pServermitPort As String, ByVal pProvider As String) As Boolean

        'Prüfung, ob der eingetragenen/gespeicherten Server erreichbar ist

        gLogW.WriteLine("[" & DateTime.Now.ToString & "] Suche SQL Server mit VALNORIX...")

        Dim lCON As New ADODB.Connection
        Dim lConnString As String

        On Error Resume Next

        lConnString = "Provider=" & pProvider & ";Password=" & gSQLPasswort & ";User ID=" & gSQLUser & ";Data Source=" & pServermitPort

        lCON.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        lCON.Mode = ADODB.ConnectModeEnum.adModeRead
        lCON.ConnectionTimeout = 15
        lCON.CommandTimeout = 15
        lCON.Open(lConnString)
        If Err.Number = 0 Then
            KPPVorhanden = True
        Else
            KPPVorhanden = False
        End If
        Err.Clear()
        ' Close after a failed Open would raise, but the resume-next handler swallows that error.
        lCON.Close()
        lCON = Nothing
        gLogW.WriteLine("[" & DateTime.Now.ToString & "] Suche SQL Server mit VALNORIX abgeschlossen." & vbCrLf)
    End Function

''' <summary>
''' Creates a shortcut that starts Access with the front-end file and records its path in the
''' registry. Returns 0 on success or 2 on any error. gInstallPfad and gAccessPfad must already be
''' set.
''' </summary>
Public Function VerknuepfungenAnlegen(pWas As String) As Integer

        On Error GoTo Fehler

        Dim reg As Microsoft.Win32.RegistryKey
        ' reg is only used afterwards to read back the written value. If the key is missing, that
        ' read raises and the function jumps to the error label after the shortcut is already
        ' saved.
        reg = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(gKeyPathAT)

        VerknuepfungenAnlegen = 0

        On Error GoTo Fehler 'Möglicher Fehler, wenn Portal fehlt
        gLogW.WriteLine("[" & DateTime.Now.ToString & "] Frontendsuche...")

        Dim lShell, lRegObj, lLink As Object
        Dim lOrdner, quelle As String

        quelle = gInstallPfad & "VALNORIX.accde"

        gLogW.WriteLine("[" & DateTime.Now.ToString & "] " & pWas & "-Verknüpfung anlegen...")

        ' The WMI registry provider performs the write; HKEY_LOCAL_MACHINE selects the hive in its
        ' call.
        lRegObj = GetObject("winmgmts:{impersonationLevel=impersonate}!\\.\root\default:StdRegProv")
        lShell = CreateObject("WScript.Shell")

        ' Maps the requested location to a shell special folder. Any other value gives an empty
        ' folder, so the link path becomes "\" plus the link name.
        Select Case pWas
            Case "Desktop"
                lOrdner = lShell.SpecialFolders("AllUsersDesktop").ToString
            Case "UserDesktop"
                lOrdner = lShell.SpecialFolders("Desktop").ToString
            Case "Startmenu"
                lOrdner = lShell.SpecialFolders("AllUsersStartmenu").ToString
            Case "UserStartmenu"
                lOrdner = lShell.SpecialFolders("Startmenu").ToString
            Case Else
                lOrdner = ""
        End Select

        lLink = lShell.CreateShortcut(lOrdner & "\" & gLinkName & ".lnk")
        lLink.TargetPath = gAccessPfad
        ' Quotes around the path keep it a single argument even when it contains spaces.
        lLink.arguments = """" & quelle & """"

        lLink.WindowStyle = AppWinStyle.MaximizedFocus
        lLink.IconLocation = gInstallPfad & "VALNORIX.ico"
        lLink.Description = gLinkName

        lLink.Save
        gLogW.WriteLine("[" & DateTime.Now.ToString & "] " & pWas & "-Verknüpfung wurde angelegt.")

        ' The value name is pWas plus "Link"; for example, "Desktop" writes "DesktopLink".
        lRegObj.SetStringValue(HKEY_LOCAL_MACHINE, gKeyPathAT, pWas & "Link", lOrdner & "\" & gLinkName & ".lnk")
        gLogW.WriteLine("[" & DateTime.Now.ToString & "] Eintrag in Registry für " & pWas & "Link: " & reg.GetValue(pWas & "Link"))

        'Desktop-Icon aktualisieren
        Desktop_aktualisieren.WinApi.RefreshDesktop()

        Exit Function
Fehler:
        gLogW.WriteLine("[" & DateTime.Now.ToString & "] " & pWas & "-Verknüpfung konnte nicht angelegt werden, Fehler: " & Err.Number & " " & Err.Description)
        gFehler = gFehler + 1
        VerknuepfungenAnlegen = 2
    End Function
    ''' <summary>
    ''' Searches Access install roots from newest to oldest and stores the first hit in gAccessPfad.
    ''' It returns a message text, and an error text that also increments gFehler when no version is
    ''' found.
    ''' </summary>
    Public Function GetMSAccessInformation() As String

        Dim regkey As String
        ' The array has six slots, but only the first three are filled and scanned.
        Dim accessVersions(5) As String

        accessVersions(0) = "16.0"
        accessVersions(1) = "15.0"
        accessVersions(2) = "14.0"

        gLogW.WriteLine("[" & DateTime.Now.ToString & "] Suche installierte Access Version")

        GetMSAccessInformation = ""

        For i As Integer = 0 To 2
            regkey = "SOFTWARE\Microsoft\Office\" & accessVersions(i) & "\Access\InstallRoot"

            Using reg As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(regkey)
                If Not reg Is Nothing Then
                    ' The Path value is concatenated directly with the executable name, so it
                    ' needs a trailing separator in the registry.
                    gAccessPfad = reg.GetValue("Path") & "MSACCESS.EXE"
                    GetMSAccessInformation = "MS Access Version " & accessVersions(i) & " gefunden"
                    Exit For
                End If
            End Using
        Next
        ' If no version is found, gAccessPfad keeps its previous value, which the log line below
        ' then shows.
        If GetMSAccessInformation = "" Then
            GetMSAccessInformation = "Fehler: Keine passende MS Access Version gefunden"
            gFehler = gFehler + 1
        End If

        gLogW.WriteLine("[" & DateTime.Now.ToString & "] " & GetMSAccessInformation & " Installationspfad: " & gAccessPfad)

    End Function


End Module
