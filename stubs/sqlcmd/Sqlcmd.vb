' Stand-in for SQL Server's sqlcmd.exe: runs the script's batches (split at GO lines) through the
' SQL Server stand-in with the login given. On an error it prints it and exits non-zero.
Module Sqlcmd

    Function Main(ByVal argumente As String()) As Integer
        Dim werte As New Dictionary(Of String, String)
        For i As Integer = 0 To argumente.Length - 2 Step 2
            werte(argumente(i)) = argumente(i + 1)
        Next
        Try
            Dim ordner As String = SqlServerStandIn.InstanzOrdner(werte("-S"))
            Using datenbank = SqlServerStandIn.Anmelden(ordner, New Dictionary(Of String, String) From {{"Initial Catalog", werte("-d")}}, werte("-U"), werte("-P"))
                Dim skript As String = File.ReadAllText(werte("-i").Replace("\", "/"))
                For Each batch In Regex.Split(skript, "^\s*GO\s*$", RegexOptions.Multiline Or RegexOptions.IgnoreCase)
                    If batch.Trim() <> "" Then SqlServerStandIn.Ausfuehren(ordner, datenbank, batch)
                Next
            End Using
            Return 0
        Catch ex As Exception
            Console.Error.WriteLine("Msg: " & ex.Message)
            Return 1
        End Try
    End Function

End Module
