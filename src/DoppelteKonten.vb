' Checks and cleans account data in the database named by gUrsprungsOLEDB over ADODB.
' KontoIndexVorhanden and Datenbereinigen each open their own client-side connection, run one
' statement and close it again, so no connection state is kept between calls. Both test Err.Number
' after opening and after executing. A failed open or execute becomes a text result ("Nein" or
' "NOK") instead of an exception. Each step is written to gLogW, and a message box appears when
' the server cannot be reached.
Imports ADODB
Module DoppelteKonten
    ''' <summary>
    ''' Reports whether index IX_Konto exists on dbo.tabKonto as "Ja" or "Nein". A failed connection
    ''' or index query gives "Nein".
    ''' </summary>
    Function KontoIndexVorhanden() As String
        ' A failing statement is skipped and leaves its error in Err, so the Err.Number tests
        ' below are the only error handling; Err.Clear after each failure keeps an old error from
        ' being seen by a later test.
        On Error Resume Next

        Dim oConnection As New Connection
        'Connectionstring abfragen und öffnen (entpr. Variable oder registry-Eintrag)
        gLogW.WriteLine($"[{Date.Now}] Index IX_Konto auf tabKonto wird gesucht...")
        gLogW.WriteLine($"[{Date.Now}] Verbindung zum Server herstellen...")
        With oConnection
            .CursorLocation = CursorLocationEnum.adUseClient
            .Mode = ConnectModeEnum.adModeRead
            .CommandTimeout = 15
            .ConnectionTimeout = 15
            .Open(gUrsprungsOLEDB, "", "")
        End With

        If Err.Number <> 0 Then

            MsgBox("Der im VALNORIX-Frontend angegebene Server oder die Datenbank existiert nicht oder ist nicht erreichbar. Bitte stellen Sie sicher, dass die Angaben im aktuell installierten Frontend korrekt sind und versuchen Sie es erneut.")
            gLogW.WriteLine($"[{Date.Now}] Verbindung zum Server fehlgeschlagen. Fehler: {Err.Number} {Err.Description}")
            Err.Clear()
            KontoIndexVorhanden = "Nein"
        Else

            gLogW.WriteLine($"[{Date.Now}] Verbindung zum Server hergestellt.")
            gLogW.WriteLine($"[{Date.Now}] Vorhandensein von Index IX_Konto auf tabKonto wird überprüft...")
            Dim oRs As Recordset

            oRs = oConnection.Execute("IF  EXISTS (SELECT * FROM sys.indexes WHERE object_id = OBJECT_ID(N'dbo.tabKonto') AND name = N'IX_Konto') Select 'Ja' ELSE Select 'Nein'")
            If Err.Number <> 0 Then
                gLogW.WriteLine($"[{Date.Now}] Vorhandensein von Index IX_Konto auf tabKonto konnte nicht überprüft werden. Fehler: {Err.Number} {Err.Description}")
                Err.Clear()
                KontoIndexVorhanden = "Nein"
            Else

                ' The SQL selects exactly one row from either branch of its IF, so EOF is only a
                ' fallback; the field holds the literal 'Ja' or 'Nein' chosen by that IF.
                If oRs.EOF = False Then
                    KontoIndexVorhanden = oRs.Fields(0).Value.ToString
                    gLogW.WriteLine($"[{Date.Now}] IX_Konto auf Tabelle tabKonto vorhanden: {KontoIndexVorhanden}")
                Else
                    KontoIndexVorhanden = "Nein"
                    gLogW.WriteLine($"[{Date.Now}] IX_Konto auf Tabelle tabKonto fehlt.")
                End If
            End If
            ' The connection is closed only on this branch, where Open succeeded.
            oConnection.Close()
            oConnection = Nothing
        End If

    End Function

    Function Datenbereinigen() As String
        On Error Resume Next
        Dim oConnection As New Connection
        gLogW.WriteLine($"[{Date.Now}] Datenbereinigung wird gestartet...")

        'Connectionstring abfragen und öffnen (entpr. Variable oder registry-Eintrag)
        gLogW.WriteLine($"[{Date.Now}] Verbindung zum Server herstellen...")

        With oConnection
            .CursorLocation = CursorLocationEnum.adUseClient
            .Mode = ConnectModeEnum.adModeRead
            ' ADODB counts these in seconds, so 6000 gives the cleanup procedure far more time
            ' than the 15 used by the index check before the command is cancelled.
            .CommandTimeout = 6000
            .ConnectionTimeout = 6000
            .Open(gUrsprungsOLEDB, "", "")
        End With

        If Err.Number <> 0 Then

            MsgBox("Der im VALNORIX-Frontend angegebene Server oder die Datenbank existiert nicht oder ist nicht erreichbar. Bitte stellen Sie sicher, dass die Angaben im aktuell installierten Frontend korrekt sind und versuchen Sie es erneut.")
            gLogW.WriteLine($"[{Date.Now}] Verbindung zum Server fehlgeschlagen. Fehler: {Err.Number} {Err.Description}")
            Err.Clear()
            Datenbereinigen = "NOK"
        Else

            gLogW.WriteLine($"[{Date.Now}] Verbindung zum Server hergestellt.")
            gLogW.WriteLine($"[{Date.Now}] Doppelte Konten werden entfernt und Summen auf KN und KNE-Ebene berechnet...")
            Setup.Cursor = Cursors.WaitCursor
            oConnection.Execute("EXEC spBereinigeDuplikateKonten")
            ' The cursor is reset before the error test; because execution carries on after a
            ' failed Execute, the form leaves the wait state whether the procedure succeeded or
            ' not.
            Setup.Cursor = Cursors.Default
            If Err.Number <> 0 Then
                gLogW.WriteLine($"[{Date.Now}] Datenbereinigung war nicht erfolgreich. Fehler: {Err.Number} {Err.Description}")
                Datenbereinigen = "NOK"
                Err.Clear()
            Else
                gLogW.WriteLine($"[{Date.Now}] Datenbereinigung war erfolgreich.")
                ' "OK" means only that the stored procedure raised no error; any result it returns
                ' is not read.
                Datenbereinigen = "OK"
            End If
            oConnection.Close()
            oConnection = Nothing
        End If
    End Function

End Module
