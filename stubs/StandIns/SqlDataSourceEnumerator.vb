' Stand-in for the SQL Server Browser's answer, which Mono's SqlDataSourceEnumerator does not
' give: one row for each instance of the SQL Server stand-in (SqlServerStandIn).
Namespace Sql

    Public Class SqlDataSourceEnumerator
        Public Shared ReadOnly Property Instance As New SqlDataSourceEnumerator

        Public Function GetDataSources() As DataTable
            Dim tabelle As New DataTable()
            For Each spalte In {"ServerName", "InstanceName", "IsClustered", "Version"}
                tabelle.Columns.Add(spalte)
            Next
            Dim ordner As String = If(Environment.GetEnvironmentVariable("SQLSERVER_STANDIN"), "")
            If Directory.Exists(ordner) Then
                For Each instanz In Directory.GetDirectories(ordner)
                    Dim name As String = Path.GetFileName(instanz)
                    tabelle.Rows.Add(Environment.MachineName, If(name = "MSSQLSERVER", "", name), "No", File.ReadAllText(Path.Combine(instanz, "version.txt")).Trim())
                Next
            End If
            Return tabelle
        End Function
    End Class

End Namespace
