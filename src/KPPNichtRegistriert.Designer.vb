<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class KPPNichtRegistriert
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(KPPNichtRegistriert))
        Me.KPP_Suchen = New System.Windows.Forms.Button()
        Me.KPPFrontendPfad = New System.Windows.Forms.TextBox()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Abbruch = New System.Windows.Forms.Button()
        Me.Ueberschrift = New System.Windows.Forms.Label()
        Me.FolderBrowserDialog1 = New System.Windows.Forms.FolderBrowserDialog()
        Me.SuspendLayout()
        '
        'KPP_Suchen
        '
        Me.KPP_Suchen.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.KPP_Suchen.Location = New System.Drawing.Point(448, 65)
        Me.KPP_Suchen.Name = "KPP_Suchen"
        Me.KPP_Suchen.Size = New System.Drawing.Size(236, 28)
        Me.KPP_Suchen.TabIndex = 3
        Me.KPP_Suchen.Text = "&Pfad zur KPP-Anwendung suchen"
        Me.KPP_Suchen.UseVisualStyleBackColor = True
        '
        'KPPFrontendPfad
        '
        Me.KPPFrontendPfad.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.KPPFrontendPfad.Location = New System.Drawing.Point(12, 68)
        Me.KPPFrontendPfad.Name = "KPPFrontendPfad"
        Me.KPPFrontendPfad.Size = New System.Drawing.Size(430, 23)
        Me.KPPFrontendPfad.TabIndex = 8
        '
        'Button1
        '
        Me.Button1.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button1.Location = New System.Drawing.Point(12, 110)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(236, 28)
        Me.Button1.TabIndex = 9
        Me.Button1.Text = "&Übernehmen"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'Abbruch
        '
        Me.Abbruch.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Abbruch.Location = New System.Drawing.Point(448, 110)
        Me.Abbruch.Name = "Abbruch"
        Me.Abbruch.Size = New System.Drawing.Size(236, 28)
        Me.Abbruch.TabIndex = 10
        Me.Abbruch.Text = "&Abbruch"
        Me.Abbruch.UseVisualStyleBackColor = True
        '
        'Ueberschrift
        '
        Me.Ueberschrift.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Ueberschrift.Location = New System.Drawing.Point(11, 9)
        Me.Ueberschrift.Name = "Ueberschrift"
        Me.Ueberschrift.Size = New System.Drawing.Size(672, 45)
        Me.Ueberschrift.TabIndex = 17
        Me.Ueberschrift.Text = "Der Standort der Datei ""VALNORIX.mde"" wurde in der Registry nicht gefunden. Bitte ge" & _
            "ben Sie den Standort manuell an oder wählen Sie ihn über die Schaltfläche aus.."
        '
        'KPPNichtRegistriert
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(696, 160)
        Me.Controls.Add(Me.Ueberschrift)
        Me.Controls.Add(Me.Abbruch)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.KPPFrontendPfad)
        Me.Controls.Add(Me.KPP_Suchen)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "KPPNichtRegistriert"
        Me.Text = "KPP Auswahltool ohne Registrierungseintrag"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents KPP_Suchen As System.Windows.Forms.Button
    Friend WithEvents KPPFrontendPfad As System.Windows.Forms.TextBox
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Abbruch As System.Windows.Forms.Button
    Friend WithEvents Ueberschrift As System.Windows.Forms.Label
    Friend WithEvents FolderBrowserDialog1 As System.Windows.Forms.FolderBrowserDialog
End Class
