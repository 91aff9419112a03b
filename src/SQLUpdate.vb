' Brings the database up to gAktuelleVersionInt by running numbered update scripts from the
' installation folder through sqlcmd.exe, and runs an index reorganisation script the same way.
' ServerUpdate reads the current version and walks each later version number. For each one it runs
' the matching script if it exists, then re-reads the version and stops at the first mismatch. The
' script path and sqlcmd prefix are module fields that only ServerUpdate sets, so
' IndexReorganisation needs ServerUpdate to have run first.
Option Explicit On

Module SQLUpdate

    ''' <summary>
    ''' Module-level state shared by both subs, including the loop counter i.
    ''' </summary>
    Private strUpdatePfad As String
    Private strUpdateScript As String
    Private strUpdateScriptP As String
    Private strShellBefehl As String
    Private strSQLCMD As String
    Private strBackendVersion As String
    Private i, intBackendversion As Integer

    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' SQL-Scriptnamen konsequent ändern, damit parallele Nutzung von beiden
    ' Updatetools (Setup Admintool/Setup Valnorix_Local) möglich ist
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Const gSQLScript = "dbo.UpdateXXX.sql"
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Sub ServerUpdate()

        strUpdatePfad = New System.IO.FileInfo(System.Windows.Forms.Application.ExecutablePath).DirectoryName & gInstallationsOrdner
        strUpdateScript = ControlChars.Quote & strUpdatePfad & gSQLScript & ControlChars.Quote
        strSQLCMD = "sqlcmd.exe -i "

        strBackendVersion = KPPFunktionen.Pruefe_Version()

        ' Pads one-decimal versions so the last two characters are the minor part: "7.3" becomes
        ' "7.30". Versions already reported with two decimals pass through unchanged.
        Select Case strBackendVersion
            Case "7.2"
                strBackendVersion = "7.20"
            Case "7.3"
                strBackendVersion = "7.30"
            Case "7.4"
                strBackendVersion = "7.40"
            Case "7.5"
                strBackendVersion = "7.50"
            Case "7.6"
                strBackendVersion = "7.60"
            Case Else
        End Select

        ' Joins the first and last two characters and converts implicitly: "7.30" gives "730", so
        ' the loop starts at 731 and looks for dbo.Update731.sql.
        intBackendversion = Left(strBackendVersion, 1) & Right(strBackendVersion, 2)

        For i = intBackendversion + 1 To gAktuelleVersionInt

            ' Rebuilt from the template on every pass, because the Replace below already consumed
            ' XXX in the previous one.
            strUpdateScript = ControlChars.Quote & strUpdatePfad & gSQLScript & ControlChars.Quote

            strUpdateScript = Replace(strUpdateScript, "XXX", i.ToString)

            ' Quotes are only for the shell, so Dir gets the bare path; a version number without a
            ' script file is skipped and the loop goes on.
            strUpdateScriptP = Replace(strUpdateScript, ControlChars.Quote, "")
            If Dir(strUpdateScriptP) <> "" Then

                strShellBefehl = strSQLCMD & strUpdateScript & " -S " & Argument(gUrsprungsServername) & " -U " & Argument(gSQLUser) & " -P " & Argument(gSQLPasswort) & " -d " & Argument(gSQLDBNAme)
                gLogW.WriteLine("[" & Date.Now.ToString & "] SQL-Update-Befehl: " & OhnePasswort(strShellBefehl))
                ' Waiting for sqlcmd to exit makes the version read just after reflect this
                ' script.
                Shell(strShellBefehl, AppWinStyle.MinimizedFocus, True)

                ' Converts the number back to version text: 785 gives "7.85". The versions are
                ' compared as numbers, because the backend reports 7.30 as "7.3". Stopping at the
                ' first mismatch keeps later scripts off a schema that did not reach this step.
                Dim SkriptVersion As String = Left(i.ToString, 1) & "." & Right(i.ToString, 2)

                If Val(KPPFunktionen.Pruefe_Version) = Val(SkriptVersion) Then
                    gLogW.WriteLine("[" & Date.Now.ToString & "] Update auf Version " & SkriptVersion & " erfolgreich.")
                Else
                    gLogW.WriteLine("[" & Date.Now.ToString & "] Update auf Version " & SkriptVersion & " fehlgeschlagen.")
                    Exit For
                End If
            End If
        Next i

        ' gVersion is compared as text, so the database must report exactly that string.
        If KPPFunktionen.Pruefe_Version = gVersion Then
            MsgBox("Die VALNORIX-Datenbank wurde auf Version 7.91 aktualisiert.")
            Setup.KPPDB.Enabled = False
        Else
            MsgBox("Das Update der VALNORIX-Datenbank auf Version 7.91 ist fehlgeschlagen, bitte informieren Sie Ihren Systemadministrator.")
            Setup.KPPDB.Enabled = True
        End If

    End Sub

    Public Sub IndexReorganisation()
        ' strUpdatePfad and strSQLCMD are assigned only in ServerUpdate; without an earlier call
        ' they are still empty.
        strUpdateScript = ControlChars.Quote & strUpdatePfad & "dbo.IndexReorg.sql" & ControlChars.Quote
        strUpdateScriptP = Replace(strUpdateScript, ControlChars.Quote, "")
        If Dir(strUpdateScriptP) <> "" Then
            strShellBefehl = strSQLCMD & strUpdateScript & " -S " & Argument(gUrsprungsServername) & " -U " & Argument(gSQLUser) & " -P " & Argument(gSQLPasswort) & " -d " & Argument(gSQLDBNAme)
            gLogW.WriteLine("[" & Date.Now.ToString & "] SQL-Reorg-Befehl: " & OhnePasswort(strShellBefehl))

            Shell(strShellBefehl, AppWinStyle.MinimizedFocus, True)

            gLogW.WriteLine("[" & Date.Now.ToString & "] SQL-Reorg-Befehl erfolgreich beendet: " & OhnePasswort(strShellBefehl))
        End If
    End Sub

    ' Setzt einen Wert als einzelnes Kommandozeilenargument in Anführungszeichen
    Private Function Argument(ByVal wert As String) As String
        ' Follows Windows command-line quoting: backslashes before a quote are doubled and get one
        ' more to escape it, and trailing backslashes are doubled before the closing quote.
        ' Example: C:\dir\ becomes "C:\dir\\", a\"b becomes "a\\\"b", and Nothing becomes "".
        If wert Is Nothing Then wert = ""
        Dim ergebnis As String = ControlChars.Quote
        Dim anzahlBackslash As Integer = 0
        For Each zeichen As Char In wert
            If zeichen = "\"c Then
                anzahlBackslash += 1
            ElseIf zeichen = ControlChars.Quote Then
                ergebnis &= New String("\"c, anzahlBackslash + 1)
                anzahlBackslash = 0
            Else
                anzahlBackslash = 0
            End If
            ergebnis &= zeichen
        Next
        Return ergebnis & New String("\"c, anzahlBackslash) & ControlChars.Quote
    End Function

    ' Entfernt das Passwort aus einem Befehl für die Protokollierung
    Private Function OhnePasswort(ByVal befehl As String) As String
        ' Masking relies on the command having been built with this same Argument output, so the
        ' quoted password text matches exactly.
        Return Replace(befehl, " -P " & Argument(gSQLPasswort), " -P ***")
    End Function

End Module
