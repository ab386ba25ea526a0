''' <summary>
''' Edits the list of address book archive paths in Adressbücher.xml beside the program, which
''' Form1.Adressaktualisieren reads.
''' </summary>
Public Class frmAdressbuch

    Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Private Sub frmAdressbuch_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The instance is not used again. The calls below go through Shared members of
        ' Adressbuchmanager, and they rely on this constructor having pointed them at
        ' Adressbücher.xml beside the program.
        Dim Manager As New Xmlerweiterung.Adressbuchmanager(Application.StartupPath & "\Adressbücher.xml", "Adressbücher", True)
        Xmlerweiterung.Adressbuchmanager.Öffnen()
        ' Fills the list box with the Pfad attribute of each Adressbuch node.
        Xmlerweiterung.Adressbuchmanager.GetNodeList_into_Listbox("Adressbuch", "Pfad", lbAdressbücher, True)
    End Sub

    Private Sub btnHinzufügen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnHinzufügen.Click
        ' Empty text is ignored. A path that is already listed is added a second time.
        If Not tbPfad.Text = "" Then
            lbAdressbücher.Items.Add(tbPfad.Text)
            tbPfad.Text = ""
        End If
    End Sub

    Private Sub btnEntfernen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEntfernen.Click
        If lbAdressbücher.SelectedIndex >= 0 Then
            lbAdressbücher.Items.RemoveAt(lbAdressbücher.SelectedIndex)
        End If
    End Sub

    Private Sub btnSpeichern_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSpeichern.Click
        ' The list box holds the only copy of the edits, so closing the form any other way drops
        ' them.
        Xmlerweiterung.Adressbuchmanager.SpeicherAdressbücher(lbAdressbücher)
        Me.Close()
    End Sub
End Class
