' Collects address cards in memory and writes them to one XML file. AdressbuchEinlesen logs on to
' the messaging API, walks the address book archive at a given path and turns each entry into a
' card through AdressKarte.LeseAdresse. SchreibeAdressen then appends every collected card to the
' file, creating the file first if needed. Cards are only ever added, so repeating a read or a
' write produces duplicates.
Imports System.Xml

Namespace Tobit
Public Class AdressKartenListe
    Private _AdressKarten As New ArrayList

    ''' <summary>
    ''' If a step fails part way, the cards already added stay in the list, the message is shown in
    ''' a message box, and the session is logged off if logon succeeded.
    ''' </summary>
    Public Sub AdressbuchEinlesen(ByVal UncPfadAdressbuch As String)
        'liest alle Adressen aus den Adressbüchern in eine Collection
        Dim Msg2Objekt As DvApi32.MessageItem2
        Dim Karte As Call_ID_Pure_Server.Tobit.AdressKarte
        Dim ADB As DvApi32.Account
        Try
            ' Creates the API object from its ProgID through late-bound COM, so the component must
            ' be registered on the machine.
            Dim David As DvApi32.DavidAPI = CreateObject("DVOBJAPILib.DvISEAPI", "")
            David.LoginOptions = DvApi32.DvLoginOptions.DvLoginForceAsyncDuplicate
            ADB = David.Logon()
            Dim AddressBook As DvApi32.AddressBook
            Dim Archiv As DvApi32.Archive
            Dim i As Integer
            Archiv = ADB.GetArchive(UncPfadAdressbuch)
            AddressBook = Archiv.AddressBook()
            ' The loop bound is evaluated once, and each loop index from 0 to Count - 1 is passed
            ' as the entry ID.
            For i = 0 To Archiv.AddressBook.Count - 1
                Msg2Objekt = AddressBook.Archive.GetArchiveEntryByID(i)
                Karte = New Call_ID_Pure_Server.Tobit.AdressKarte
                Karte.LeseAdresse(Msg2Objekt)
                _AdressKarten.Add(Karte)
            Next i
            ADB.Logoff()
        Catch ex As Exception
            MsgBox(ex.Message())
            If Not ADB Is Nothing Then
                ADB.Logoff()
            End If
        End Try
    End Sub
    Public Sub AdressKarteEinlesen(ByVal UncPfadAdressKarte As String)
        'Liest eine einzelne Adresse ein.
    End Sub
    Public Sub AdressKarteEinlesen(ByVal Msg2Objekt As DvApi32.MessageItem2)
        'Lädt eine neue Adresskarte der Liste hinzu
        Dim Karte As New Call_ID_Pure_Server.Tobit.AdressKarte
        Karte.LeseAdresse(Msg2Objekt)
        _AdressKarten.Add(Karte)
    End Sub

    'Funktionen
    Public Function SucheNummer(ByVal Nummer As String) As XmlNode
        'Sucht nach einer Rufnummer
        For Each xKarte As AdressKarte In _AdressKarten
            If xKarte.CheckNummer(Nummer) Then
                MsgBox("test")
            End If
        Next
    End Function
    ''' <summary>
    ''' When the file is missing, the first card creates it, so an empty list throws
    ''' ArgumentOutOfRangeException here. An existing file is loaded and all cards are appended
    ''' after its current content.
    ''' </summary>
    Public Sub SchreibeAdressen(ByVal Dateipfad As String)
        If IO.File.Exists(Dateipfad) = False Then
            _AdressKarten(0).Dateierstellen(Dateipfad)
        End If
        Dim xmlDoc As New XmlDocument
        xmlDoc.Load(Dateipfad)
        'Schreibt Alle Adressen in die Xml Datei.
        For Each xKarte As AdressKarte In _AdressKarten
            xmlDoc.DocumentElement.AppendChild(xKarte.GetNode(xmlDoc))
        Next
        xmlDoc.Save(Dateipfad)
    End Sub
End Class
End Namespace
