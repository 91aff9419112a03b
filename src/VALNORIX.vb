''' <summary>
''' Collects a SQL Server name, optional port, server version, database name, SQL user and password
''' in a dialog, and passes them on through shared globals before starting the update. The install
''' handler first runs Eingabepruefung, which fills the credential globals and strServer; only then
''' are the provider and the OLE DB connection string built. The server search fills the same
''' credential globals and calls Server_Vorhanden. It proposes a version through
''' SQLVersion_vorschlagen, which also runs whenever the server selection changes.
''' </summary>
Public Class VALNORIX
    ''' <summary>
    ''' Server address for the connection string: the server name, plus ",port" when a port is
    ''' entered. It is set only by Eingabepruefung, so it stays empty until validation succeeds.
    ''' </summary>
    Dim strServer As String

    Private Sub InstallVALNORIX_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles InstallVALNORIX.Click
        ' Validation also fills strServer and the credential globals, so it must run before the
        ' connection string is assembled below.
        If Not Eingabepruefung() Then
            Exit Sub
        End If

        gUrsprungsServername = MeineServer.Text

        ' With no detected local version, the provider follows the chosen version text: "SQL
        ' Server 2008 R2" gives SQLNCLI10, and any other unlisted text falls to SQLNCLI11.
        ' Otherwise Provider_Bestimmen derives it from the detected version.
        If LocalServerVersions.Text = "" Then
            Select Case ServerVersion.Text
                Case "SQL Server 2005"
                    gProvider = "SQLNCLI"

                Case "SQL Server 2008", "SQL Server 2008 R2"
                    gProvider = "SQLNCLI10"

                Case Else
                    gProvider = "SQLNCLI11"

            End Select
        Else
            gProvider = Provider_Bestimmen(LocalServerVersions.Text)
        End If

        ' Example: server "SRV\INST" with port 1433 yields Data Source=SRV\INST,1433.
        gUrsprungsOLEDB = "Provider=" & gProvider & ";Data Source=" & strServer & ";Initial Catalog=" & gSQLDBNAme & ";User ID=" & gSQLUser & ";Password=" & gSQLPasswort

        ' ServerUpdate takes no arguments, so the entered values reach it only through the globals
        ' set above.
        Me.Close()

        ServerUpdate()
    End Sub

    Private Function Eingabepruefung() As Boolean
        ' Starts as True and turns False at the first empty field. Only the three database fields
        ' get focus back.
        Eingabepruefung = True

        If MeineServer.Text = "" Then
            MsgBox("Bitte geben Sie den Servernamen an.")
            Eingabepruefung = False
            Exit Function
        End If

        If ServerVersion.Text = "" Then
            MsgBox("Bitte geben Sie die Version des Servers an.")
            Eingabepruefung = False
            Exit Function
        End If

        If DBName.Text = "" Then
            MsgBox("Bitte geben Sie den gewünschten Namen für die Datenbank des Auswahltools an.")
            DBName.Focus()
            Eingabepruefung = False
            Exit Function
        End If

        If DBBenutzer.Text = "" Then
            MsgBox("Bitte geben Sie den gewünschten Namen für den SQL-Benutzer an.")
            DBBenutzer.Focus()
            Eingabepruefung = False
            Exit Function
        End If

        If DBPasswort.Text = "" Then
            MsgBox("Bitte geben Sie das gewünschte Passwort für den SQL-Benutzer an.")
            DBPasswort.Focus()
            Eingabepruefung = False
            Exit Function
        End If

        ' Globals are written only after every check passed, so a failed validation leaves earlier
        ' values unchanged.
        gSQLDBNAme = DBName.Text
        gSQLPasswort = DBPasswort.Text
        gSQLUser = DBBenutzer.Text

        strServer = MeineServer.Text
        ' wenn die Portnummer angegeben ist
        If Len(Portnummer.Text) <> 0 Then
            strServer = strServer + "," + Portnummer.Text
        End If

    End Function

    Private Sub Abbruch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Abbruch.Click
        Me.Close()

    End Sub

    Private Sub VALNORIX_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Text = "Updateassistent KPP Auswahltool SQL 7.91"

        ServerVersion.Items.Add("SQL Server 2008")
        ServerVersion.Items.Add("SQL Server 2008 R2")
        ServerVersion.Items.Add("SQL Server 2012")
        ServerVersion.Items.Add("SQL Server 2016")
        ServerVersion.Items.Add("SQL Server 2017")

    End Sub

    Private Sub Server_suchen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Server_suchen.Click
        ' Same three database checks as Eingabepruefung, but server name and version are not
        ' required, since the search runs before a server is chosen.
        If DBName.Text = "" Then
            MsgBox("Bitte geben Sie den gewünschten Namen für die Datenbank des Auswahltools an.")
            DBName.Focus()
            Exit Sub
        End If

        If DBBenutzer.Text = "" Then
            MsgBox("Bitte geben Sie den gewünschten Namen für den SQL-Benutzer an.")
            DBBenutzer.Focus()
            Exit Sub
        End If

        If DBPasswort.Text = "" Then
            MsgBox("Bitte geben Sie das gewünschte Passwort für den SQL-Benutzer an.")
            DBPasswort.Focus()
            Exit Sub
        End If

        gSQLDBNAme = DBName.Text
        gSQLPasswort = DBPasswort.Text
        gSQLUser = DBBenutzer.Text

        Me.Cursor = Cursors.WaitCursor
        ' An empty result means no database was found; the cursor is reset on both paths.
        If Server_Vorhanden() = "" Then
            MsgBox("Es wurde keine VALNORIX Datenbank auf erreichbaren SQL Servern gefunden. " + vbNewLine + "Bitte stellen Sie sicher, dass die Installation der VALNORIX-Datenbank-Komponente erfolgreich durchgeführt wurde." + vbNewLine + vbNewLine + "Sollte dies sichergestellt sein und die Datenbank wurde dennoch nicht gefunden, so kann das daran liegen, " + vbNewLine + "dass zur Verbindung auf den entsprechenden Server zusätzlich zu Servername und Instanzname eine Portangabe notwendig ist.")
            Me.Cursor = Cursors.Default

            Exit Sub
        Else
            Me.Cursor = Cursors.Default
        End If

        ' A single found server is selected directly and its version proposed. With several, the
        ' list drops down, and picking one triggers the SelectedIndexChanged handler below.
        If MeineServer.Items.Count = 1 Then
            MeineServer.SelectedItem = MeineServer.Items(0)
            SQLVersion_vorschlagen(LocalServerVersions, MeineServer, ServerVersion)
        Else
            MeineServer.Focus()
            MeineServer.DroppedDown = True
        End If
    End Sub

    Private Sub MeineServer_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MeineServer.SelectedIndexChanged
        Call SQLVersion_vorschlagen(LocalServerVersions, MeineServer, ServerVersion)

    End Sub

End Class
