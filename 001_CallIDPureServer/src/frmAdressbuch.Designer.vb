Partial Public Class frmAdressbuch
    Inherits System.Windows.Forms.Form

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)

    End Sub

    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents tbPfad As System.Windows.Forms.TextBox
    Friend WithEvents btnHinzufügen As NETXP.Controls.XPButton
    Friend WithEvents lbAdressbücher As System.Windows.Forms.ListBox
    Friend WithEvents btnEntfernen As NETXP.Controls.XPButton
    Friend WithEvents btnSpeichern As NETXP.Controls.XPButton
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.Label1 = New System.Windows.Forms.Label
        Me.tbPfad = New System.Windows.Forms.TextBox
        Me.btnHinzufügen = New NETXP.Controls.XPButton
        Me.lbAdressbücher = New System.Windows.Forms.ListBox
        Me.btnEntfernen = New NETXP.Controls.XPButton
        Me.btnSpeichern = New NETXP.Controls.XPButton
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(8, 12)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(344, 16)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Pfad des Adressbuch-Archivs:"
        '
        'tbPfad
        '
        Me.tbPfad.Location = New System.Drawing.Point(8, 32)
        Me.tbPfad.Name = "tbPfad"
        Me.tbPfad.Size = New System.Drawing.Size(344, 20)
        Me.tbPfad.TabIndex = 1
        '
        'btnHinzufügen
        '
        Me.btnHinzufügen.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnHinzufügen.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.btnHinzufügen.Location = New System.Drawing.Point(360, 30)
        Me.btnHinzufügen.Name = "btnHinzufügen"
        Me.btnHinzufügen.Size = New System.Drawing.Size(96, 23)
        Me.btnHinzufügen.TabIndex = 2
        Me.btnHinzufügen.Text = "Hinzufügen"
        Me.ToolTip1.SetToolTip(Me.btnHinzufügen, "Fügt den Pfad der Liste hinzu.")
        '
        'lbAdressbücher
        '
        Me.lbAdressbücher.HorizontalScrollbar = True
        Me.lbAdressbücher.Location = New System.Drawing.Point(8, 64)
        Me.lbAdressbücher.Name = "lbAdressbücher"
        Me.lbAdressbücher.Size = New System.Drawing.Size(344, 160)
        Me.lbAdressbücher.TabIndex = 3
        '
        'btnEntfernen
        '
        Me.btnEntfernen.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnEntfernen.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.btnEntfernen.Location = New System.Drawing.Point(360, 64)
        Me.btnEntfernen.Name = "btnEntfernen"
        Me.btnEntfernen.Size = New System.Drawing.Size(96, 23)
        Me.btnEntfernen.TabIndex = 4
        Me.btnEntfernen.Text = "Entfernen"
        Me.ToolTip1.SetToolTip(Me.btnEntfernen, "Entfernt den markierten Pfad.")
        '
        'btnSpeichern
        '
        Me.btnSpeichern.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnSpeichern.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.btnSpeichern.Location = New System.Drawing.Point(360, 200)
        Me.btnSpeichern.Name = "btnSpeichern"
        Me.btnSpeichern.Size = New System.Drawing.Size(96, 23)
        Me.btnSpeichern.TabIndex = 5
        Me.btnSpeichern.Text = "Speichern"
        Me.ToolTip1.SetToolTip(Me.btnSpeichern, "Speichert die Liste der Adressbücher.")
        '
        'frmAdressbuch
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(464, 232)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.tbPfad)
        Me.Controls.Add(Me.btnHinzufügen)
        Me.Controls.Add(Me.lbAdressbücher)
        Me.Controls.Add(Me.btnEntfernen)
        Me.Controls.Add(Me.btnSpeichern)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmAdressbuch"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Verwaltung der Adressbücher"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
