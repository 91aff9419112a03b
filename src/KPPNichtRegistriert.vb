''' <summary>
''' Lets the user name the frontend folder by hand. The OK button stores an existing folder in the
''' shared gInstallPfad and closes the form, while a folder that does not exist keeps the form open.
''' Cancelling sets gInstallPfad to an empty string before closing.
''' </summary>
Public Class KPPNichtRegistriert

    Private Sub KPP_Suchen_Click(sender As System.Object, e As System.EventArgs) Handles KPP_Suchen.Click
        If FolderBrowserDialog1.ShowDialog() = DialogResult.OK Then
            KPPFrontendPfad.Text = FolderBrowserDialog1.SelectedPath
        End If
    End Sub

    Private Sub Button1_Click(sender As System.Object, e As System.EventArgs) Handles Button1.Click
        ' Only an existing folder is accepted, and its text is stored exactly as entered.
        If System.IO.Directory.Exists(KPPFrontendPfad.Text) Then
            KPPFunktionen.gInstallPfad = KPPFrontendPfad.Text
        Else
            MsgBox("Der angegebene Ordner existiert nicht, bitte ändern Sie Ihre Eingabe oder brechen Sie den gesamten Vorgang ab.")
            Exit Sub
        End If
        Me.Close()
    End Sub

    Private Sub Abbruch_Click(sender As System.Object, e As System.EventArgs) Handles Abbruch.Click
        ' An empty gInstallPfad marks that no folder was chosen.
        KPPFunktionen.gInstallPfad = ""
        Me.Close()
    End Sub

    Private Sub KPPNichtRegistriert_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load
        Ueberschrift.Text = "Der Standort der Datei VALNORIX.mde wurde in der Registry nicht gefunden. Bitte geben Sie den Standort manuell an oder wählen Sie ihn über die Schaltfläche aus."
        KPP_Suchen.Text = "&Pfad zur VALNORIX-Anwendung suchen"
    End Sub
End Class
