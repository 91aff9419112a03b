' Stand-in for Windows' notepad.exe: shows the file it is given, read-only.
Module Notepad

    Sub Main(ByVal argumente As String())
        Dim pfad As String = String.Join(" ", argumente).Replace("\", "/")
        Dim fenster As New Form With {.Text = Path.GetFileName(pfad) & " - Editor", .Width = 800, .Height = 600}
        fenster.Controls.Add(New TextBox With {.Multiline = True, .ReadOnly = True, .ScrollBars = ScrollBars.Both, .Dock = DockStyle.Fill, .Text = File.ReadAllText(pfad)})
        Application.Run(fenster)
    End Sub

End Module
