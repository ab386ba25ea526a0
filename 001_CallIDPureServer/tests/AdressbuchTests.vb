Imports Call_ID_Pure_Server.Tobit

''' <summary>
''' The address books read through the David stand-in, and the caller cards that Form1.sucheNummer
''' has written for each licensed client. The licence check refuses every key, so these call
''' Adressbuch directly with a licence count of 2.
''' </summary>
Public Class AdressbuchTests

    ''' <summary>
    ''' xUnit makes a new instance for each test, so each test gets its own copy of the sample
    ''' server and its own card folder.
    ''' </summary>
    Private ReadOnly DavidRoot As String = Programm.Beispielserver()
    Private ReadOnly Buch As New Adressbuch(Path.Combine(DavidRoot, "archive/Kunden"))
    Private ReadOnly Tapi As String = Programm.Neu("karten")

    Public Sub New()
        ' DvISEAPI.Logon reads this variable. It is process-wide, which is why a test that clears
        ' it cannot harm the next test's constructor.
        Environment.SetEnvironmentVariable("DAVID_ROOT", DavidRoot)
    End Sub

    ''' <summary>
    ''' A card file is named "&lt;MSN&gt;_&lt;n&gt;.xml" inside the folder numbered after the
    ''' client. Only the first Adresskarte node is read.
    ''' </summary>
    Private Function Karte(ByVal Client As Integer, ByVal Datei As String, ByVal Element As String) As String
        Dim Doc As New Xml.XmlDocument
        Doc.Load(Path.Combine(Tapi, Client & "/" & Datei & ".xml"))
        Return Doc.SelectSingleNode("Adresskarten/Adresskarte/" & Element).InnerText
    End Function

    ''' <summary>
    ''' An empty number leaves two spaces side by side, as in the expected strings below.
    ''' </summary>
    Private Function Eintrag(ByVal Karte As Adresskarte1) As String
        Return Karte.Angezeigtername & ": " & Karte.GeschäftlichTel & " " & Karte.PrivatTel & " " & Karte.MobilTel
    End Function

    <Fact>
    Public Sub AdressbuchWirdÜberDavidGelesen()
        ' The three entries come back in the ordinal order of their file names.
        Assert.True(Buch.AdressenAuslesen(DavidRoot, "anna", "geheim"))
        Assert.Equal("Kunden", Buch.Name)
        Assert.Equal(New String() {"Schmidt, Anna: 0301234567  01712345678", "Meier, Bernd: 089555100 0897654321 ", "Wolf, Clara:  0403344556 01609876543"}, Buch.AdressKarten.ToArray.Select(AddressOf Eintrag))

        ' A missing archive folder gives False, not an exception.
        Assert.False(New Adressbuch(Path.Combine(DavidRoot, "archive/Fehlt")).AdressenAuslesen(DavidRoot, "", ""))
        Environment.SetEnvironmentVariable("DAVID_ROOT", Nothing)
        ' With DAVID_ROOT unset, Logon throws, and AdressenAuslesen reports that as False.
        Assert.False(New Adressbuch(Path.Combine(DavidRoot, "archive/Kunden")).AdressenAuslesen(DavidRoot, "", ""))
    End Sub

    <Fact>
    Public Sub AdresskarteLiestEinenDavidEintrag()
        ' Index 1 is the second entry file in name order, the same Meier entry that Adresskarte1
        ' reads in the first test.
        Dim Eintrag As DvApi32.MessageItem2 = New DVOBJAPILib.DvISEAPI().Logon().GetArchive(Path.Combine(DavidRoot, "archive/Kunden")).GetArchiveEntryByID(1)
        Dim Karte As New AdressKarte(Eintrag)
        Assert.Equal("Meier, Bernd", Karte.Angezeigtername)
        Assert.Equal("Meier & Söhne", Karte.Firma)
        ' Here the business number reads 4989555100, while Adresskarte1 renders the same entry's
        ' number as 089555100.
        Assert.Equal("4989555100", Karte.Geschäftlich)
        Assert.Equal("0897654321", Karte.Privat)

        ' The whole address book written as card nodes and read back, one card per entry.
        Dim Liste As New AdressKartenListe
        Dim Datei As String = Path.Combine(Tapi, "liste.xml")
        Liste.AdressbuchEinlesen(Path.Combine(DavidRoot, "archive/Kunden"))
        Liste.SchreibeAdressen(Datei)
        Dim Doc As New Xml.XmlDocument
        Doc.Load(Datei)
        Dim Gelesen As New List(Of String)
        For Each Knoten As Xml.XmlNode In Doc.DocumentElement.ChildNodes
            Karte = New AdressKarte(Knoten)
            Gelesen.Add(Karte.Angezeigtername & ": " & Karte.Vorname & " " & Karte.Privat)
        Next
        ' Schmidt has no private number, so her line ends in a space.
        Assert.Equal(New String() {"Schmidt, Anna: Anna ", "Meier, Bernd: Bernd 0897654321", "Wolf, Clara: Clara 0403344556"}, Gelesen)
    End Sub

    <Fact>
    Public Sub KartenFürJedenClient()
        ' The result is not checked here. The call only loads the cards for the searches below.
        Buch.AdressenAuslesen(DavidRoot, "", "")
        ' A licence count of 2 writes one card into folder 1 and one into folder 2, and the loop
        ' at the end checks both. A second call for the same MSN 21 is written as 21_2 beside
        ' 21_1.
        Assert.True(Buch.sucheNummerAL("01712345678", "21", Tapi, 2, False))
        ' 1234567 lies inside Schmidt's business number 0301234567, so it still finds her.
        Assert.True(Buch.sucheNummerAL("1234567", "21", Tapi, 2, False))
        ' With the last argument False, an unknown number writes no card (see 22_1 below). With
        ' True, a card "Unbekannt" is written that keeps the number.
        Assert.False(Buch.sucheNummerAL("0991", "22", Tapi, 2, False))
        Assert.False(Buch.sucheNummerAL("0991", "23", Tapi, 2, True))
        ' An empty number counts as found and gives a card with RufendeNr "ohne Nummer".
        Assert.True(Buch.sucheNummerAL("", "24", Tapi, 2, False))
        Assert.True(Buch.sucheNummer("0897654321", "25", Tapi, 2, False))

        For Client As Integer = 1 To 2
            Assert.Equal("Schmidt, Anna", Karte(Client, "21_1", "Angezeigtername"))
            Assert.Equal("01712345678", Karte(Client, "21_1", "RufendeNr"))
            Assert.Equal("Schmidt, Anna", Karte(Client, "21_2", "Angezeigtername"))
            Assert.Equal("1234567", Karte(Client, "21_2", "RufendeNr"))
            Assert.False(File.Exists(Path.Combine(Tapi, Client & "/22_1.xml")))
            Assert.Equal("Unbekannt", Karte(Client, "23_1", "Angezeigtername"))
            Assert.Equal("0991", Karte(Client, "23_1", "RufendeNr"))
            Assert.Equal("ohne Nummer", Karte(Client, "24_1", "RufendeNr"))
            Assert.Equal("Meier, Bernd", Karte(Client, "25_1", "Angezeigtername"))
            ' Adresskarte1 reads a written card back with the same three numbers.
            Dim Gelesen As New Adresskarte1(Path.Combine(Tapi, Client & "/21_1.xml"))
            Assert.Equal("Schmidt, Anna: 0301234567  01712345678", Eintrag(Gelesen))
        Next
        Assert.False(Directory.Exists(Path.Combine(Tapi, "3")))
    End Sub

    <Fact>
    Public Sub SucheNummerNimmtDieNiedrigsteWertung()
        ' This address book is filled in memory, so David is not asked.
        Dim Karten As New Adressbuch
        For Each Nummer As String In New String() {"03012345678", "0301234599", "030123", "0301234568"}
            Dim Karte1 As New Adresskarte1
            Karte1.Angezeigtername = Nummer
            Karte1.GeschäftlichTel = Nummer
            Karten.AdressKarten.Add(Karte1)
        Next
        ' Against 0301234567, the cards 03012345678 and 030123 both rate 5 (one number starts with
        ' the other), 0301234568 rates 20 and 0301234599 rates 30. The tie at 5 goes to the card
        ' added first.
        Assert.True(Karten.sucheNummer("0301234567", "21", Tapi, 1, True))
        Assert.Equal("03012345678", Karte(1, "21_1", "Angezeigtername"))

        Assert.False(Karten.sucheNummer("0897654321", "22", Tapi, 1, True))
        Assert.Equal("Unbekannt", Karte(1, "22_1", "Angezeigtername"))
    End Sub

End Class
