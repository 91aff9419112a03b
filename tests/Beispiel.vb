Imports Mono.Data.Sqlite

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' The example machine of stubs/beispiel, laid out anew for each test in the folder that the test
' command's umgebung.sh names, with the program's update folder beside the test host.
Module Beispiel

    Public ReadOnly Ordner As String = Environment.GetEnvironmentVariable("BEISPIEL")
    Public ReadOnly Frontend As String = Path.Combine(Ordner, "Programme/VALNORIX/VALNORIX.accde")
    Public ReadOnly Backend As String = Path.Combine(Ordner, "sqlserver/VALNORIX/KPP.db")
    Public ReadOnly UpdateOrdner As String = Path.Combine(Path.GetDirectoryName(Application.ExecutablePath), "VALNORIX791")

    Public Sub Anlegen()
        ' Mono keeps the registry it has read in memory: the key is dropped before it is laid anew.
        Microsoft.Win32.Registry.LocalMachine.DeleteSubKeyTree(gKeyPathAT, False)
        Dim skript As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../stubs/beispiel/anlegen.sh"))
        Using p = Process.Start(New ProcessStartInfo("bash", """" & skript & """ """ & Path.GetDirectoryName(Application.ExecutablePath) & """") With {.UseShellExecute = False})
            p.WaitForExit()
            Assert.Equal(0, p.ExitCode)
        End Using
        ' The test host runs from elsewhere: the update folder is copied beside it.
        For Each datei In Directory.GetFiles(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "VALNORIX791"))
            File.Copy(datei, Path.Combine(UpdateOrdner, Path.GetFileName(datei)), True)
        Next
        ' A new process of the program starts with these empty.
        gInstallPfad = ""
        gUrsprungsOLEDB = ""
        gUrsprungsPW = ""
        gClientText = ""
    End Sub

    Public Function Abfrage(ByVal datei As String, ByVal sql As String) As List(Of String)
        Dim zeilen As New List(Of String)
        Using verbindung As New SqliteConnection("Data Source=" & datei & ";FailIfMissing=True")
            verbindung.Open()
            Using leser = New SqliteCommand(sql, verbindung).ExecuteReader()
                While leser.Read()
                    zeilen.Add(String.Join("|", Enumerable.Range(0, leser.FieldCount).Select(Function(i) leser(i).ToString)))
                End While
            End Using
        End Using
        Return zeilen
    End Function

    ' Mono lets no other handle in this process read a file that the program writes.
    Public Function Log() As String
        Using p = Process.Start(New ProcessStartInfo("cat", """" & gLogdatei.Replace("\", "/") & """") With {.UseShellExecute = False, .RedirectStandardOutput = True})
            Return p.StandardOutput.ReadToEnd()
        End Using
    End Function

    ' Starts the program's main window as the application framework does.
    Public Function Starten() As Setup
        Global.UpdateVALNORIX_Local.My.MyProject.Forms.Setup = Nothing
        Dim fenster As Setup = Global.UpdateVALNORIX_Local.My.MyProject.Forms.Setup
        fenster.Show()
        Return fenster
    End Function

    Public Sub Ausfuehren(ByVal datei As String, ByVal sql As String)
        Using verbindung As New SqliteConnection("Data Source=" & datei & ";FailIfMissing=True")
            verbindung.Open()
            Call New SqliteCommand(sql, verbindung).ExecuteNonQuery()
        End Using
    End Sub

End Module

' Answers the program's message boxes (recording their texts) and runs the given steps on each
' other modal dialog, from a timer on the test's thread.
Public Class Dialoge
    Implements IDisposable

    Public ReadOnly Meldungen As New List(Of String)
    Public Antwort As DialogResult = DialogResult.Yes
    Public ReadOnly Schritte As New Queue(Of Action(Of Form))
    Private WithEvents mTimer As New Timer With {.Interval = 50}

    Public Sub New()
        mTimer.Start()
    End Sub

    Private Sub Ticken(sender As Object, e As EventArgs) Handles mTimer.Tick
        For Each fenster As Form In Application.OpenForms.Cast(Of Form).ToList()
            If fenster.GetType().Name = "MessageBoxForm" Then
                If fenster.DialogResult <> DialogResult.None Then Continue For
                Dim feld = Function(name As String) fenster.GetType().GetField(name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(fenster)
                Meldungen.Add(CStr(feld("msgbox_text")))
                fenster.DialogResult = If(CType(feld("msgbox_buttons"), MessageBoxButtons) = MessageBoxButtons.YesNo, Antwort, DialogResult.OK)
                Return
            End If
        Next
        For Each fenster As Form In Application.OpenForms.Cast(Of Form).ToList()
            If fenster.Modal AndAlso Schritte.Count > 0 Then
                ' Posted, so that a message box that the step opens finds this timer free.
                Dim schritt = Schritte.Dequeue()
                fenster.BeginInvoke(Sub() schritt(fenster))
                Return
            End If
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        mTimer.Dispose()
        For Each fenster As Form In Application.OpenForms.Cast(Of Form).ToList()
            fenster.Dispose()
        Next
    End Sub
End Class
