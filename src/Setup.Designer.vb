<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Setup
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Setup))
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.Willkommen = New System.Windows.Forms.Label()
        Me.Starttext = New System.Windows.Forms.Label()
        Me.VALNORIX_Installation = New System.Windows.Forms.Button()
        Me.Hinweise = New System.Windows.Forms.TextBox()
        Me.Abbrechen = New System.Windows.Forms.Button()
        Me.KPPDB = New System.Windows.Forms.Button()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Datensichern = New System.Windows.Forms.Button()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.IndexReorg = New System.Windows.Forms.Button()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Datenbereinigung = New System.Windows.Forms.Button()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.InitialImage = CType(resources.GetObject("PictureBox1.InitialImage"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(636, 25)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(266, 103)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.PictureBox1.TabIndex = 1
        Me.PictureBox1.TabStop = False
        '
        'Willkommen
        '
        Me.Willkommen.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Willkommen.Location = New System.Drawing.Point(14, 70)
        Me.Willkommen.Name = "Willkommen"
        Me.Willkommen.Size = New System.Drawing.Size(616, 23)
        Me.Willkommen.TabIndex = 2
        Me.Willkommen.Text = "Willkommen bei der Installation des KPP Auswahltools Version 5.02 (Lokale Install" & _
    "ation)"
        '
        'Starttext
        '
        Me.Starttext.AutoSize = True
        Me.Starttext.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Starttext.Location = New System.Drawing.Point(14, 134)
        Me.Starttext.Name = "Starttext"
        Me.Starttext.Size = New System.Drawing.Size(207, 17)
        Me.Starttext.TabIndex = 3
        Me.Starttext.Text = "Ergebnisse der Systemprüfung:"
        '
        'VALNORIX_Installation
        '
        Me.VALNORIX_Installation.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.VALNORIX_Installation.Location = New System.Drawing.Point(17, 444)
        Me.VALNORIX_Installation.Name = "VALNORIX_Installation"
        Me.VALNORIX_Installation.Size = New System.Drawing.Size(321, 30)
        Me.VALNORIX_Installation.TabIndex = 5
        Me.VALNORIX_Installation.Text = "Update &KPP Auswahltool auf Version "
        Me.VALNORIX_Installation.UseVisualStyleBackColor = True
        '
        'Hinweise
        '
        Me.Hinweise.AcceptsReturn = True
        Me.Hinweise.AcceptsTab = True
        Me.Hinweise.BackColor = System.Drawing.SystemColors.HighlightText
        Me.Hinweise.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Hinweise.ForeColor = System.Drawing.Color.Black
        Me.Hinweise.Location = New System.Drawing.Point(17, 154)
        Me.Hinweise.MaximumSize = New System.Drawing.Size(1800, 300)
        Me.Hinweise.MinimumSize = New System.Drawing.Size(776, 60)
        Me.Hinweise.Multiline = True
        Me.Hinweise.Name = "Hinweise"
        Me.Hinweise.ReadOnly = True
        Me.Hinweise.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.Hinweise.Size = New System.Drawing.Size(885, 150)
        Me.Hinweise.TabIndex = 10
        Me.Hinweise.TabStop = False
        '
        'Abbrechen
        '
        Me.Abbrechen.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Abbrechen.Location = New System.Drawing.Point(769, 549)
        Me.Abbrechen.Name = "Abbrechen"
        Me.Abbrechen.Size = New System.Drawing.Size(120, 30)
        Me.Abbrechen.TabIndex = 8
        Me.Abbrechen.Text = "&Abbruch"
        Me.Abbrechen.UseVisualStyleBackColor = True
        '
        'KPPDB
        '
        Me.KPPDB.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.KPPDB.Location = New System.Drawing.Point(17, 392)
        Me.KPPDB.Name = "KPPDB"
        Me.KPPDB.Size = New System.Drawing.Size(321, 30)
        Me.KPPDB.TabIndex = 6
        Me.KPPDB.Text = "&Update der KPP Datenbank (Backend)"
        Me.KPPDB.UseVisualStyleBackColor = True
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(364, 415)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(0, 15)
        Me.Label5.TabIndex = 15
        '
        'Label6
        '
        Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(364, 392)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(394, 45)
        Me.Label6.TabIndex = 16
        Me.Label6.Text = "Aktualisieren Sie die Datenbank (Dieser Button ist inaktiv, wenn das Update bereit" & _
    "s durchführt wurde)"
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ImageAlign = System.Drawing.ContentAlignment.BottomRight
        Me.Label1.Location = New System.Drawing.Point(364, 444)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(389, 30)
        Me.Label1.TabIndex = 17
        Me.Label1.Text = "Aktualisieren Sie die Anwendung (Dieser Button ist inaktiv, wenn das Update berei" & _
    "ts durchgeführt wurde)"
        '
        'Label2
        '
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(364, 344)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(394, 18)
        Me.Label2.TabIndex = 19
        Me.Label2.Text = "Bitte führen Sie eine Sicherung der alten Version durch. (Optional)"
        '
        'Datensichern
        '
        Me.Datensichern.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Datensichern.Location = New System.Drawing.Point(17, 337)
        Me.Datensichern.Name = "Datensichern"
        Me.Datensichern.Size = New System.Drawing.Size(321, 30)
        Me.Datensichern.TabIndex = 18
        Me.Datensichern.Text = "&Sicherung der alten Version"
        Me.Datensichern.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.ImageAlign = System.Drawing.ContentAlignment.BottomRight
        Me.Label3.Location = New System.Drawing.Point(364, 496)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(389, 30)
        Me.Label3.TabIndex = 21
        Me.Label3.Text = "Führen Sie einen Index-Reorg durch. Achtung, dieser Vorgang kann bei großen Daten" & _
    "banken bis zu einer Stunde dauern!"
        '
        'IndexReorg
        '
        Me.IndexReorg.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.IndexReorg.Location = New System.Drawing.Point(17, 496)
        Me.IndexReorg.Name = "IndexReorg"
        Me.IndexReorg.Size = New System.Drawing.Size(321, 30)
        Me.IndexReorg.TabIndex = 20
        Me.IndexReorg.Text = "&Index-Reorganisation"
        Me.IndexReorg.UseVisualStyleBackColor = True
        '
        'Label4
        '
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.ImageAlign = System.Drawing.ContentAlignment.BottomRight
        Me.Label4.Location = New System.Drawing.Point(364, 549)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(389, 30)
        Me.Label4.TabIndex = 23
        Me.Label4.Text = "Führen Sie eine Datenbereinigung durch. Dieser Vorgang kann bei großen Datenbanke" & _
    "n bis zu einer Stunde dauern!"
        '
        'Datenbereinigung
        '
        Me.Datenbereinigung.Enabled = False
        Me.Datenbereinigung.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Datenbereinigung.Location = New System.Drawing.Point(17, 549)
        Me.Datenbereinigung.Name = "Datenbereinigung"
        Me.Datenbereinigung.Size = New System.Drawing.Size(321, 30)
        Me.Datenbereinigung.TabIndex = 22
        Me.Datenbereinigung.Text = "&Duplikate Konten bereinigen"
        Me.Datenbereinigung.UseVisualStyleBackColor = True
        '
        'Setup
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(920, 602)
        Me.ControlBox = False
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Datenbereinigung)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.IndexReorg)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Datensichern)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.KPPDB)
        Me.Controls.Add(Me.Hinweise)
        Me.Controls.Add(Me.VALNORIX_Installation)
        Me.Controls.Add(Me.Abbrechen)
        Me.Controls.Add(Me.Starttext)
        Me.Controls.Add(Me.Willkommen)
        Me.Controls.Add(Me.PictureBox1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Setup"
        Me.Text = "Setup KPP AT 5.02 (Lokale Installation)"
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents PictureBox1 As PictureBox
    Friend WithEvents Willkommen As Label
    Friend WithEvents Starttext As Label
    Friend WithEvents VALNORIX_Installation As Button
    Friend WithEvents Hinweise As TextBox
    Friend WithEvents Abbrechen As Button
    Friend WithEvents KPPDB As Button
    Friend WithEvents Label5 As Label
    Friend WithEvents Label6 As Label
    Friend WithEvents Label1 As Label
    Friend WithEvents Label2 As Label
    Friend WithEvents Datensichern As Button
    Friend WithEvents Label3 As Label
    Friend WithEvents IndexReorg As Button
    Friend WithEvents Label4 As Label
    Friend WithEvents Datenbereinigung As Button
End Class
