<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Datensicherung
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Datensicherung))
        Me.Sicherung = New System.Windows.Forms.Button()
        Me.Datenpfad = New System.Windows.Forms.TextBox()
        Me.DataPath = New System.Windows.Forms.Button()
        Me.FolderBrowserDialog1 = New System.Windows.Forms.FolderBrowserDialog()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.Abbruch = New System.Windows.Forms.Button()
        Me.KPPVorVersion = New System.Windows.Forms.Label()
        Me.Hinweise = New System.Windows.Forms.TextBox()
        Me.SuspendLayout()
        '
        'Sicherung
        '
        Me.Sicherung.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Sicherung.Location = New System.Drawing.Point(12, 181)
        Me.Sicherung.Name = "Sicherung"
        Me.Sicherung.Size = New System.Drawing.Size(209, 29)
        Me.Sicherung.TabIndex = 18
        Me.Sicherung.Text = "&Weiter"
        Me.Sicherung.UseVisualStyleBackColor = True
        '
        'Datenpfad
        '
        Me.Datenpfad.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Datenpfad.Location = New System.Drawing.Point(12, 127)
        Me.Datenpfad.Name = "Datenpfad"
        Me.Datenpfad.Size = New System.Drawing.Size(255, 23)
        Me.Datenpfad.TabIndex = 7
        '
        'DataPath
        '
        Me.DataPath.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DataPath.Location = New System.Drawing.Point(510, 127)
        Me.DataPath.Name = "DataPath"
        Me.DataPath.Size = New System.Drawing.Size(209, 27)
        Me.DataPath.TabIndex = 8
        Me.DataPath.Text = "&Ordner auswählen"
        Me.DataPath.UseVisualStyleBackColor = True
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(12, 107)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(192, 17)
        Me.Label4.TabIndex = 4
        Me.Label4.Text = "Pfad für die Sicherungsdaten"
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.FileName = "OpenFileDialog1"
        '
        'Abbruch
        '
        Me.Abbruch.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Abbruch.Location = New System.Drawing.Point(510, 181)
        Me.Abbruch.Name = "Abbruch"
        Me.Abbruch.Size = New System.Drawing.Size(209, 29)
        Me.Abbruch.TabIndex = 19
        Me.Abbruch.Text = "&Abbruch"
        Me.Abbruch.UseVisualStyleBackColor = True
        '
        'KPPVorVersion
        '
        Me.KPPVorVersion.AutoSize = True
        Me.KPPVorVersion.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.KPPVorVersion.Location = New System.Drawing.Point(273, 130)
        Me.KPPVorVersion.Name = "KPPVorVersion"
        Me.KPPVorVersion.Size = New System.Drawing.Size(73, 16)
        Me.KPPVorVersion.TabIndex = 20
        Me.KPPVorVersion.Text = "VALNORIX_55"
        '
        'Hinweise
        '
        Me.Hinweise.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.Hinweise.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Hinweise.Location = New System.Drawing.Point(12, 26)
        Me.Hinweise.Multiline = True
        Me.Hinweise.Name = "Hinweise"
        Me.Hinweise.ReadOnly = True
        Me.Hinweise.Size = New System.Drawing.Size(707, 58)
        Me.Hinweise.TabIndex = 21
        Me.Hinweise.TabStop = False
        '
        'Datensicherung
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(731, 250)
        Me.ControlBox = False
        Me.Controls.Add(Me.Hinweise)
        Me.Controls.Add(Me.KPPVorVersion)
        Me.Controls.Add(Me.Abbruch)
        Me.Controls.Add(Me.Datenpfad)
        Me.Controls.Add(Me.DataPath)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Sicherung)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Datensicherung"
        Me.Text = "Wo soll die alte Version gesichert werden?"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Sicherung As System.Windows.Forms.Button
    Friend WithEvents Datenpfad As System.Windows.Forms.TextBox
    Friend WithEvents DataPath As System.Windows.Forms.Button
    Friend WithEvents FolderBrowserDialog1 As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents Abbruch As System.Windows.Forms.Button
    Friend WithEvents KPPVorVersion As System.Windows.Forms.Label
    Friend WithEvents Hinweise As System.Windows.Forms.TextBox
End Class
