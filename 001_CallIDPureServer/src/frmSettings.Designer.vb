Partial Public Class frmSettings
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
    Friend WithEvents nudZEntfernen As System.Windows.Forms.NumericUpDown
    Friend WithEvents cbZHinzufügen As System.Windows.Forms.CheckBox
    Friend WithEvents tbZeichen As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents tbLog As System.Windows.Forms.TextBox
    Friend WithEvents cbMini As System.Windows.Forms.CheckBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents nudInterval As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents tbUser As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents tbPw As System.Windows.Forms.TextBox
    Friend WithEvents btnSpeichern As NETXP.Controls.XPButton
    Friend WithEvents btnAbbrechen As NETXP.Controls.XPButton

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.Label1 = New System.Windows.Forms.Label
        Me.nudZEntfernen = New System.Windows.Forms.NumericUpDown
        Me.cbZHinzufügen = New System.Windows.Forms.CheckBox
        Me.tbZeichen = New System.Windows.Forms.TextBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.tbLog = New System.Windows.Forms.TextBox
        Me.cbMini = New System.Windows.Forms.CheckBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.nudInterval = New System.Windows.Forms.NumericUpDown
        Me.Label4 = New System.Windows.Forms.Label
        Me.tbUser = New System.Windows.Forms.TextBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.tbPw = New System.Windows.Forms.TextBox
        Me.btnSpeichern = New NETXP.Controls.XPButton
        Me.btnAbbrechen = New NETXP.Controls.XPButton
        CType(Me.nudZEntfernen, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudInterval, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(8, 12)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(184, 16)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Ziffern vorne entfernen:"
        '
        'nudZEntfernen
        '
        Me.nudZEntfernen.Location = New System.Drawing.Point(200, 10)
        Me.nudZEntfernen.Name = "nudZEntfernen"
        Me.nudZEntfernen.Size = New System.Drawing.Size(80, 20)
        Me.nudZEntfernen.TabIndex = 1
        Me.nudZEntfernen.Maximum = New Decimal(New Integer() {20, 0, 0, 0})
        '
        'cbZHinzufügen
        '
        Me.cbZHinzufügen.Location = New System.Drawing.Point(8, 40)
        Me.cbZHinzufügen.Name = "cbZHinzufügen"
        Me.cbZHinzufügen.Size = New System.Drawing.Size(184, 20)
        Me.cbZHinzufügen.TabIndex = 2
        Me.cbZHinzufügen.Text = "Zeichen voranstellen:"
        '
        'tbZeichen
        '
        Me.tbZeichen.Location = New System.Drawing.Point(200, 40)
        Me.tbZeichen.Name = "tbZeichen"
        Me.tbZeichen.Size = New System.Drawing.Size(80, 20)
        Me.tbZeichen.TabIndex = 3
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(8, 74)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(184, 16)
        Me.Label2.TabIndex = 4
        Me.Label2.Text = "Log-Datei (History):"
        '
        'tbLog
        '
        Me.tbLog.Location = New System.Drawing.Point(200, 72)
        Me.tbLog.Name = "tbLog"
        Me.tbLog.Size = New System.Drawing.Size(192, 20)
        Me.tbLog.TabIndex = 5
        '
        'cbMini
        '
        Me.cbMini.Location = New System.Drawing.Point(8, 100)
        Me.cbMini.Name = "cbMini"
        Me.cbMini.Size = New System.Drawing.Size(184, 20)
        Me.cbMini.TabIndex = 6
        Me.cbMini.Text = "Unsichtbar starten"
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(8, 128)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(184, 30)
        Me.Label3.TabIndex = 7
        Me.Label3.Text = "Adressbücher neu einlesen alle ... Stunden (0 = nur einmal):"
        '
        'nudInterval
        '
        Me.nudInterval.Location = New System.Drawing.Point(200, 128)
        Me.nudInterval.Name = "nudInterval"
        Me.nudInterval.Size = New System.Drawing.Size(80, 20)
        Me.nudInterval.TabIndex = 8
        Me.nudInterval.DecimalPlaces = 2
        Me.nudInterval.Increment = New Decimal(New Integer() {5, 0, 0, 65536})
        Me.nudInterval.Maximum = New Decimal(New Integer() {720, 0, 0, 0})
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(8, 168)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(184, 16)
        Me.Label4.TabIndex = 9
        Me.Label4.Text = "David-Benutzer:"
        '
        'tbUser
        '
        Me.tbUser.Location = New System.Drawing.Point(200, 166)
        Me.tbUser.Name = "tbUser"
        Me.tbUser.Size = New System.Drawing.Size(192, 20)
        Me.tbUser.TabIndex = 10
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(8, 196)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(184, 16)
        Me.Label5.TabIndex = 11
        Me.Label5.Text = "David-Passwort:"
        '
        'tbPw
        '
        Me.tbPw.Location = New System.Drawing.Point(200, 194)
        Me.tbPw.Name = "tbPw"
        Me.tbPw.Size = New System.Drawing.Size(192, 20)
        Me.tbPw.TabIndex = 12
        Me.tbPw.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        '
        'btnSpeichern
        '
        Me.btnSpeichern.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnSpeichern.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.btnSpeichern.Location = New System.Drawing.Point(200, 232)
        Me.btnSpeichern.Name = "btnSpeichern"
        Me.btnSpeichern.Size = New System.Drawing.Size(96, 23)
        Me.btnSpeichern.TabIndex = 13
        Me.btnSpeichern.Text = "Speichern"
        '
        'btnAbbrechen
        '
        Me.btnAbbrechen.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnAbbrechen.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.btnAbbrechen.Location = New System.Drawing.Point(304, 232)
        Me.btnAbbrechen.Name = "btnAbbrechen"
        Me.btnAbbrechen.Size = New System.Drawing.Size(96, 23)
        Me.btnAbbrechen.TabIndex = 14
        Me.btnAbbrechen.Text = "Abbrechen"
        '
        'frmSettings
        '
        Me.AcceptButton = Me.btnSpeichern
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me.btnAbbrechen
        Me.ClientSize = New System.Drawing.Size(408, 264)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.nudZEntfernen)
        Me.Controls.Add(Me.cbZHinzufügen)
        Me.Controls.Add(Me.tbZeichen)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.tbLog)
        Me.Controls.Add(Me.cbMini)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.nudInterval)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.tbUser)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.tbPw)
        Me.Controls.Add(Me.btnSpeichern)
        Me.Controls.Add(Me.btnAbbrechen)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmSettings"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Einstellungen für Call-ID Server"
        CType(Me.nudZEntfernen, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudInterval, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
