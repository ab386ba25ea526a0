Imports Call_ID_Pure_Server.Tobit

''' <summary>
''' The rules the jobs rest on.
''' </summary>
Public Class RegelnTests

    <Fact>
    Public Sub WertungVonAdresskarte1()
        ' Each row is the card's mobile number, the searched number and the expected SuchKat. For
        ' example, 0301234599 against 0301234567 rates 30. PrivatTel never matches, so only
        ' MobilTel decides.
        Dim Fälle As String(,) = {{"0301234567", "0301234567", "1"}, {"030123", "0301234567", "5"}, {"0301234567", "030123", "5"}, {"301234", "03012345", "2"}, {"03012345", "301234", "2"}, {"+49 30 1234568", "0301234567", "20"}, {"0301234599", "0301234567", "30"}, {"0301234999", "0301234567", "40"}, {"0897654321", "0301234567", "100"}}
        For i As Integer = 0 To Fälle.GetLength(0) - 1
            Dim Karte As New Adresskarte1
            Karte.MobilTel = Fälle(i, 0)
            Karte.PrivatTel = "0897654321"
            ' sucheNummer is True for every rating but 100.
            Assert.Equal(Fälle(i, 2) <> "100", Karte.sucheNummer(Fälle(i, 1)))
            Assert.Equal(Fälle(i, 2), Karte.SuchKat.ToString)
        Next
    End Sub

    <Fact>
    Public Sub AdressbuchlisteOhneÖffnenSpeichern()
        ' No other test of this process opens a document in the manager's Shared fields.
        Dim Datei As String = Path.Combine(Programm.Neu("liste"), "Adressbücher.xml")
        Dim Manager As New Xmlerweiterung.Adressbuchmanager(Datei, "Adressbücher", True)
        Dim Liste As New ListBox
        Liste.Items.Add("/david/archive/Kunden")
        ' Saving works without Öffnen and creates the missing file, which Öffnen then reads back.
        Xmlerweiterung.Adressbuchmanager.SpeicherAdressbücher(Liste)
        Xmlerweiterung.Adressbuchmanager.Öffnen()
        Assert.Equal(New Object() {"/david/archive/Kunden"}, Xmlerweiterung.Adressbuchmanager.GetNodeList("Adressbuch", "Pfad").ToArray)
    End Sub

    <Fact>
    Public Sub EntschlüsselnNurEigenenText()
        ' GetTempFileName creates an empty file, and encryption works without calling Open.
        Dim config As New Call_ID_Pure_Server.configmanager(Path.GetTempFileName())
        Assert.Equal("anna", config.entschlüsseln(config.verschlüsseln("anna")))
        ' Text that verschlüsseln did not produce gives "" instead of an exception, for both
        ' strings here.
        Assert.Equal("", config.entschlüsseln("anna"))
        Assert.Equal("", config.entschlüsseln("AAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAA="))
    End Sub

End Class
