' Stand-in for SQL Server, which this machine cannot have. The environment variable
' SQLSERVER_STANDIN names its folder; each subfolder is an instance (MSSQLSERVER is the default
' instance) holding version.txt (its version text), logins.txt (one "user<TAB>password" a line)
' and one SQLite file <database>.db a database. Only this machine answers. The statements are run
' against the database itself; only the T-SQL forms that the updater sends are rewritten.
Public Module SqlServerStandIn

    Public Function Verbindungsteile(ByVal verbindung As String) As Dictionary(Of String, String)
        Dim teile As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        For Each teil As String In verbindung.Split(";"c)
            Dim pos As Integer = teil.IndexOf("="c)
            If pos > 0 Then teile(teil.Substring(0, pos).Trim()) = teil.Substring(pos + 1).Trim()
        Next
        Return teile
    End Function

    Public Function DateiOeffnen(ByVal pfad As String) As SqliteConnection
        Dim verbindung As New SqliteConnection("Data Source=" & pfad.Replace("\", "/") & ";FailIfMissing=True")
        verbindung.Open()
        Return verbindung
    End Function

    ' Data Source is server[\instance][,port]; the port is accepted as it is.
    Public Function InstanzOrdner(ByVal datenquelle As String) As String
        Dim server As String = datenquelle.Split(","c)(0).Trim()
        Dim instanz As String = "MSSQLSERVER"
        If server.Contains("\") Then
            instanz = server.Substring(server.IndexOf("\"c) + 1)
            server = server.Substring(0, server.IndexOf("\"c))
        End If
        Dim lokal = {"localhost", ".", "(local)", Environment.MachineName}
        Dim ordner As String = Path.Combine(If(Environment.GetEnvironmentVariable("SQLSERVER_STANDIN"), ""), instanz)
        If Not lokal.Contains(server, StringComparer.OrdinalIgnoreCase) OrElse Not Directory.Exists(ordner) Then
            Throw New InvalidOperationException("A network-related or instance-specific error occurred while establishing a connection to SQL Server: " & datenquelle)
        End If
        Return ordner
    End Function

    ' Checks the login; without Initial Catalog nothing is opened.
    Public Function Anmelden(ByVal ordner As String, ByVal teile As Dictionary(Of String, String), ByVal benutzer As String, ByVal passwort As String) As SqliteConnection
        Dim katalog As String = ""
        If teile.ContainsKey("User ID") Then benutzer = teile("User ID")
        If teile.ContainsKey("Password") Then passwort = teile("Password")
        If teile.ContainsKey("Initial Catalog") Then katalog = teile("Initial Catalog")
        If Not File.ReadAllLines(Path.Combine(ordner, "logins.txt")).Contains(benutzer & vbTab & passwort) Then
            Throw New InvalidOperationException("Login failed for user '" & benutzer & "'.")
        End If
        If katalog = "" Then Return Nothing
        Dim datei As String = Path.Combine(ordner, katalog & ".db")
        If Not File.Exists(datei) Then Throw New InvalidOperationException("Cannot open database """ & katalog & """ requested by the login. The login failed.")
        Return DateiOeffnen(datei)
    End Function

    ' Runs every statement of the text and gives the first result that has columns.
    Public Function Abfrage(ByVal datenbank As SqliteConnection, ByVal sql As String, Optional ByVal parameter As Dictionary(Of String, Object) = Nothing) As DataTable
        Dim tabelle As New DataTable()
        Using befehl As New SqliteCommand(sql, datenbank)
            If parameter IsNot Nothing Then
                For Each p In parameter
                    befehl.Parameters.AddWithValue(p.Key, p.Value)
                Next
            End If
            Using leser = befehl.ExecuteReader()
                Do
                    If tabelle.Columns.Count = 0 AndAlso leser.FieldCount > 0 Then
                        For spalte As Integer = 0 To leser.FieldCount - 1
                            tabelle.Columns.Add(leser.GetName(spalte), GetType(Object))
                        Next
                        While leser.Read()
                            Dim werte(leser.FieldCount - 1) As Object
                            leser.GetValues(werte)
                            tabelle.Rows.Add(werte)
                        End While
                    End If
                Loop While leser.NextResult()
            End Using
        End Using
        Return tabelle
    End Function

    Public Function Ausfuehren(ByVal ordner As String, ByVal datenbank As SqliteConnection, ByVal sql As String) As DataTable
        Const Optionen = RegexOptions.IgnoreCase Or RegexOptions.Singleline
        Dim m As Match = Regex.Match(sql, "^\s*CREATE\s+PROC(?:EDURE)?\s+(?:\[?dbo\]?\.)?\[?(\w+)\]?\s+AS\s+(.*)$", Optionen)
        If m.Success Then
            ' SQL Server keeps the procedure's text in its catalog.
            Abfrage(datenbank, "CREATE TABLE IF NOT EXISTS sys_procedures (name TEXT PRIMARY KEY, definition TEXT)")
            ' SQL Server rejects CREATE PROCEDURE for a name that already exists, but INSERT OR
            ' REPLACE silently overwrites the stored text.
            Return Abfrage(datenbank, "INSERT OR REPLACE INTO sys_procedures (name, definition) VALUES (@name, @definition)",
                           New Dictionary(Of String, Object) From {{"@name", m.Groups(1).Value}, {"@definition", m.Groups(2).Value}})
        End If

        ' Only a bare procedure name matches, so EXEC with arguments falls through to the rewrites
        ' below and goes to SQLite as it is, whereas SQL Server accepts parameters.
        m = Regex.Match(sql, "^\s*EXEC(?:UTE)?\s+(?:\[?dbo\]?\.)?\[?(\w+)\]?\s*;?\s*$", Optionen)
        If m.Success Then
            Dim definition = Abfrage(datenbank, "SELECT definition FROM sys_procedures WHERE name = @name",
                                     New Dictionary(Of String, Object) From {{"@name", m.Groups(1).Value}})
            If definition.Rows.Count = 0 Then Throw New InvalidOperationException("Could not find stored procedure '" & m.Groups(1).Value & "'.")
            Return Ausfuehren(ordner, datenbank, definition.Rows(0)(0).ToString)
        End If

        m = Regex.Match(sql, "^\s*BACKUP\s+DATABASE\s+\[((?:[^\]]|\]\])+)\]\s+TO\s+DISK\s*=\s*N?'((?:[^']|'')*)'\s*;?\s*$", Optionen)
        If m.Success Then
            Using quelle = DateiOeffnen(Path.Combine(ordner, m.Groups(1).Value.Replace("]]", "]") & ".db"))
                ' The file written is a plain SQLite copy of the database rather than a SQL Server
                ' backup set, so it can be opened directly as a database.
                Return Abfrage(quelle, "VACUUM INTO @ziel",
                               New Dictionary(Of String, Object) From {{"@ziel", m.Groups(2).Value.Replace("''", "'").Replace("\", "/")}})
            End Using
        End If

        sql = Regex.Replace(sql, "\bN'", "'")
        sql = Regex.Replace(sql, "\[?\bdbo\]?\.", "", RegexOptions.IgnoreCase)
        sql = Regex.Replace(sql, "^\s*IF\s+(NOT\s+)?EXISTS\s*(\(.*\))\s*SELECT\s+(.+?)\s+ELSE\s+SELECT\s+(.+?)\s*;?\s*$", "SELECT CASE WHEN $1EXISTS $2 THEN $3 ELSE $4 END", Optionen)
        sql = Regex.Replace(sql, "\bsys\.indexes\b", "(SELECT name, tbl_name AS object_id FROM sqlite_master WHERE type = 'index')", RegexOptions.IgnoreCase)
        ' OBJECT_ID('x') becomes the literal 'x' to match the table names given as object_id
        ' above, whereas SQL Server returns an integer id.
        sql = Regex.Replace(sql, "\bOBJECT_ID\s*\(\s*('[^']*')\s*\)", "$1", RegexOptions.IgnoreCase)
        sql = Regex.Replace(sql, "\bALTER\s+INDEX\s+ALL\s+ON\s+(\S+?)\s+(?:REORGANIZE|REBUILD)\b", "REINDEX $1", RegexOptions.IgnoreCase)
        Return Abfrage(datenbank, sql)
    End Function

End Module
