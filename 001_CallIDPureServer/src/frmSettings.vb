''' <summary>
''' Edits the settings that Form1 reads from the program's .config file. User and password are
''' shown decrypted and stored encrypted.
''' </summary>
Public Class frmSettings

    Dim config As configmanager

    Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Private Sub frmSettings_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        config = New configmanager(Application.ExecutablePath & ".config")
        config.Open()

        ' Setting a NumericUpDown's Value outside its Minimum..Maximum throws, so a stored number
        ' outside the control's range stops the form from loading.
        nudZEntfernen.Value = CDec(config.GetValue("ZEntfernen"))
        cbZHinzufügen.Checked = CBool(config.GetValue("ZHinzufügen"))
        tbZeichen.Text = config.GetValue("Zeichen")
        tbLog.Text = config.GetValue("log")
        cbMini.Checked = CBool(config.GetValue("mini"))
        nudInterval.Value = CDec(config.GetValue("interval"))
        ' entschlüsseln gives "" for text that verschlüsseln did not produce. A plain or damaged
        ' stored value therefore shows as an empty box.
        tbUser.Text = config.entschlüsseln(config.GetValue("User"))
        tbPw.Text = config.entschlüsseln(config.GetValue("Pw"))
    End Sub

    Private Sub btnSpeichern_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSpeichern.Click
        ' The file is read again, so the values below are set on its current contents rather than
        ' on the copy loaded when the form opened.
        config.Open()
        config.SetValue("ZEntfernen", CStr(nudZEntfernen.Value))
        config.SetValue("ZHinzufügen", CStr(cbZHinzufügen.Checked))
        config.SetValue("Zeichen", tbZeichen.Text)
        config.SetValue("log", tbLog.Text)
        config.SetValue("mini", CStr(cbMini.Checked))
        config.SetValue("interval", CStr(nudInterval.Value))
        ' ProgrammTests shows that the stored ciphertext changes on a save even when the text
        ' stays the same.
        config.SetValue("User", config.verschlüsseln(tbUser.Text))
        config.SetValue("Pw", config.verschlüsseln(tbPw.Text))
        config.Save()
        Me.Close()
    End Sub

    ''' <summary>
    ''' Nothing is saved, so the file keeps what it had.
    ''' </summary>
    Private Sub btnAbbrechen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAbbrechen.Click
        Me.Close()
    End Sub
End Class
