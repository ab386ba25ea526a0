' Loads the entries of an archive's address book through the DvApi32 COM API into AdressKarten,
' then looks up a caller's number among those cards and writes the matching card, or an
' "Unbekannt" card, into small XML files. Pfad must be set first, by the constructor or the
' property, because every AdressenAuslesen overload opens the archive at that path, and each
' overload also fills Name from the archive's display name. sucheNummer and sucheNummerAL only
' read AdressKarten, so one of the loaders has to run before them or every number goes down the
' unknown path. For every output file, Dateierstellen first writes an empty root, then the search
' method reloads it, appends one card node and saves it.
#Region "Imports"

Imports System
Imports System.Text
Imports System.Data
Imports System.IO
Imports System.Xml

#End Region

Namespace Tobit
''' <summary>
''' Zusammenfassung für Adressbuch.
''' </summary>
Public Class Adressbuch

    ''' <summary>
    ''' Filled from the archive's DisplayName by each AdressenAuslesen overload.
    ''' </summary>
    Private _Name As String

    ''' <summary>
    ''' Archive path handed to DvAccount.GetArchive by every loader.
    ''' </summary>
    Private _Pfad As String

    ''' <summary>
    ''' Untyped list, but the search loops cast each entry to Adresskarte1, so anything else added
    ''' here breaks the For Each.
    ''' </summary>
    Public AdressKarten As New ArrayList

#Region " New 1"

    ''' <summary>
    ''' Leaves Pfad as Nothing; assign Pfad before calling any AdressenAuslesen overload.
    ''' </summary>
    Public Sub New()

    End Sub

    Public Sub New(ByVal AdressBuchPfad As String)
        Pfad = AdressBuchPfad
    End Sub

#End Region

    ''' <summary>
    ''' Appends one Adresskarte1 per address-book entry without clearing the list first, so calling
    ''' it twice duplicates every card. It returns False on any exception, and cards added before
    ''' the failure stay in the list.
    ''' </summary>
    Public Function AdressenAuslesen(ByVal DavidRoot As String) As Boolean

        Dim DvAccount As DvApi32.Account = Nothing

        Try

            Dim DavidAPI As DvApi32.DavidAPI = CreateObject("DVOBJAPILib.DvISEAPI")
            DavidAPI.LoginOptions = DvApi32.DvLoginOptions.DvLoginOptionNoGUI

            ' No user name or password is passed here; the three-argument overload supplies them.
            DvAccount = DavidAPI.Logon("", "", "", "", "", "AUTH")
            Dim DvArchive As DvApi32.Archive = DvAccount.GetArchive(Pfad)

            Name = DvArchive.DisplayName

            Dim DvAdressBuch As DvApi32.AddressBook = DvArchive.AddressBook

            Dim Adresse As DvApi32.Address
            Dim AdressKategorien As DvApi32.AddressCategories


            Dim DvField As DvApi32.Field
            Dim DvFields As DvApi32.Fields

            Dim MsgItem As DvApi32.MessageItem2

            Dim Anzeige As ListViewItem

            Dim i As Integer
            ' With an empty address book the loop body never runs and the method still returns
            ' True.
            For i = 0 To DvAdressBuch.Count - 1

                ' The archive entry and the address-book item are both fetched with the same index
                ' i and handed, together with DavidRoot, to the Adresskarte1 constructor.
                AdressKarten.Add(New Adresskarte1(DvArchive.GetArchiveEntryByID(i), DvAdressBuch.Item(i), DavidRoot))

                ' Only this overload forces a garbage collection and pumps pending window messages
                ' after every entry.
                GC.Collect()
                Application.DoEvents()
            Next

            ' The session is closed on success here and in the Catch block, so no exit leaves an
            ' open logon.
            DvAccount.Logoff()
            Return True
        Catch ex As Exception


            ' DvAccount is still Nothing if CreateObject or Logon threw, so Logoff runs only for
            ' an account that was actually obtained.
            If DvAccount Is Nothing = False Then
                DvAccount.Logoff()
            End If

            Return False
        End Try

    End Function

    ''' <summary>
    ''' With NeueListe True the existing cards are dropped first, so a reload replaces the list;
    ''' with False the new cards are appended after the old ones.
    ''' </summary>
    Public Function AdressenAuslesen(ByVal NeueListe As Boolean, ByVal davidroot As String) As Boolean
        Dim DvAccount As DvApi32.Account = Nothing

        Try

            Dim DavidAPI As DvApi32.DavidAPI = CreateObject("DVOBJAPILib.DvISEAPI")
            DavidAPI.LoginOptions = DvApi32.DvLoginOptions.DvLoginOptionNoGUI

            DvAccount = DavidAPI.Logon("", "", "", "", "", "AUTH")
            Dim DvArchive As DvApi32.Archive = DvAccount.GetArchive(Pfad)

            Name = DvArchive.DisplayName

            Dim DvAdressBuch As DvApi32.AddressBook = DvArchive.AddressBook

            Dim Adresse As DvApi32.Address
            Dim AdressKategorien As DvApi32.AddressCategories


            Dim DvField As DvApi32.Field
            Dim DvFields As DvApi32.Fields

            Dim MsgItem As DvApi32.MessageItem2

            Dim Anzeige As ListViewItem

            If NeueListe = True And AdressKarten.Count <> 0 Then AdressKarten.Clear()

            Dim i As Integer
            For i = 0 To DvAdressBuch.Count - 1

                AdressKarten.Add(New Adresskarte1(DvArchive.GetArchiveEntryByID(i), DvAdressBuch.Item(i), davidroot))

            Next

            DvAccount.Logoff()
            Return True
        Catch ex As Exception

            If DvAccount Is Nothing = False Then
                DvAccount.Logoff()
            End If

            Return False
        End Try
    End Function

    ''' <summary>
    ''' Logs on with the given user and password, and writes the exception message to the debug
    ''' output before returning False; the list is not cleared.
    ''' </summary>
    Public Function AdressenAuslesen(ByVal davidroot As String, ByVal user As String, ByVal pw As String) As Boolean

        Dim DvAccount As DvApi32.Account = Nothing

        Try

            Dim DavidAPI As DvApi32.DavidAPI = CreateObject("DVOBJAPILib.DvISEAPI")
            DavidAPI.LoginOptions = DvApi32.DvLoginOptions.DvLoginOptionNoGUI

            DvAccount = DavidAPI.Logon("", user, pw, "", "", "AUTH")
            Dim DvArchive As DvApi32.Archive = DvAccount.GetArchive(Pfad)

            Name = DvArchive.DisplayName

            Dim DvAdressBuch As DvApi32.AddressBook = DvArchive.AddressBook

            Dim Adresse As DvApi32.Address
            Dim AdressKategorien As DvApi32.AddressCategories


            Dim DvField As DvApi32.Field
            Dim DvFields As DvApi32.Fields

            Dim MsgItem As DvApi32.MessageItem2

            Dim Anzeige As ListViewItem

            Dim i As Integer
            For i = 0 To DvAdressBuch.Count - 1

                AdressKarten.Add(New Adresskarte1(DvArchive.GetArchiveEntryByID(i), DvAdressBuch.Item(i), davidroot))

            Next

            DvAccount.Logoff()
            Return True
        Catch ex As Exception
            Debug.Print("boom1 " & ex.Message)

            If DvAccount Is Nothing = False Then
                DvAccount.Logoff()
            End If

            Return False
        End Try

    End Function

    ''' <summary>
    ''' Has three outcomes. An empty number writes an "Unbekannt" card labelled "ohne Nummer" to
    ''' every slot and returns True. A matching card writes that card and returns True. Otherwise an
    ''' unknown card is written only when Unbekannte is True, and the method returns False in both
    ''' of those cases.
    ''' </summary>
    Public Function sucheNummer(ByVal Nummer As String, ByVal nebenstelle As String, ByVal tapipfad As String, ByVal lizenz As Integer, ByVal Unbekannte As Boolean) As Boolean
        Dim Unbekannt As New Adresskarte1
        Unbekannt.Angezeigtername = "Unbekannt"

        Dim MyXMLDoc As New XmlDocument

        ' In VB a Nothing string also compares equal to "", so a missing number takes this branch
        ' too.
        If Nummer = "" Then
            'unbekannte Nummer
            For i As Integer = 1 To lizenz
                ' Finds the first free file number: with nebenstelle_1.xml and _2.xml present,
                ' dateicount ends at 3. The count stops at 250, and that name is then used whether
                ' or not the file exists.
                Dim dateicount As Long = 0
                Do
                    dateicount += 1
                    If dateicount >= 250 Then
                        Exit Do
                    End If
                Loop While System.IO.File.Exists(tapipfad & "\" & i & "\" & nebenstelle & "_" & dateicount & ".xml") = True
                ' The existence check runs before the folder is created; for a new folder
                ' File.Exists is False and dateicount stays 1.
                System.IO.Directory.CreateDirectory(tapipfad & "\" & i)
                ' Creates the file with an empty Adresskarten root, so the Load below always finds
                ' a DocumentElement to append to.
                Call Dateierstellen(tapipfad & "\" & i & "\" & nebenstelle & "_" & dateicount & ".xml")

                ' The same XmlDocument is reused for every slot; Load replaces its contents, so
                ' each file ends up with exactly one card node.
                MyXMLDoc.Load(tapipfad & "\" & i & "\" & nebenstelle & "_" & dateicount & ".xml")
                MyXMLDoc.DocumentElement.AppendChild(Unbekannt.ErstelleNod(MyXMLDoc, "ohne Nummer"))
                MyXMLDoc.Save(tapipfad & "\" & i & "\" & nebenstelle & "_" & dateicount & ".xml")
            Next
            Return True
        End If

        'alle Karten suchen 
        Dim SuchListe As New ArrayList
        ' Keeps every card whose own sucheNummer reports a hit; unlike sucheNummerAL, it does not
        ' stop at the first match.
        For Each Karte As Adresskarte1 In AdressKarten
            If Karte.sucheNummer(Nummer) = True Then
                SuchListe.Add(Karte)
            End If

        Next
        ' SuchListe was just created with New, so this block runs even with no matches; Prio1 then
        ' stays Nothing and control falls through to the unknown-number part.
        If SuchListe Is Nothing = False Then
            'Prio check
            Dim Prio1 As Adresskarte1 = Nothing
            ' Only cards with SuchKat 1 to 20, 30 or 40 compete, and the smallest value wins; a
            ' tie keeps the earlier card because the comparison is strict. Example: SuchKat 30, 5
            ' and 25 give the card with 5, and 25 is ignored.
            For Each Kart As Adresskarte1 In SuchListe
                Dim kati = Kart.SuchKat
                If kati >= 1 AndAlso kati <= 19 Then
                    If Prio1 Is Nothing Then
                        Prio1 = Kart
                    Else
                        If Prio1.SuchKat > Kart.SuchKat Then
                            Prio1 = Kart
                        End If

                    End If
                ElseIf kati = 20 Then
                    If Prio1 Is Nothing Then
                        Prio1 = Kart
                    Else
                        If Prio1.SuchKat > Kart.SuchKat Then
                            Prio1 = Kart
                        End If

                    End If

                ElseIf kati = 30 Then

                    If Prio1 Is Nothing Then
                        Prio1 = Kart
                    Else
                        If Prio1.SuchKat > Kart.SuchKat Then
                            Prio1 = Kart
                        End If

                    End If

                ElseIf kati = 40 Then

                    If Prio1 Is Nothing Then
                        Prio1 = Kart
                    Else
                        If Prio1.SuchKat > Kart.SuchKat Then
                            Prio1 = Kart
                        End If

                    End If

                End If
            Next

            ' The found card is written with the caller's actual number. With lizenz 0 or less no
            ' file is written, yet the method still returns True.
            If Prio1 Is Nothing = False Then

                Dim PrioXMLDoc As New XmlDocument

                ' Each slot i from 1 to lizenz gets its own subfolder under tapipfad and its own
                ' numbered file.
                For i As Integer = 1 To lizenz
                    Dim dateicount As Long = 0
                    Do
                        dateicount += 1
                        If dateicount >= 250 Then
                            Exit Do
                        End If
                    Loop While System.IO.File.Exists(tapipfad & "\" & i & "\" & nebenstelle & "_" & dateicount & ".xml") = True
                    System.IO.Directory.CreateDirectory(tapipfad & "\" & i)
                    Call Dateierstellen(tapipfad & "\" & i & "\" & nebenstelle & "_" & dateicount & ".xml")

                    PrioXMLDoc.Load(tapipfad & "\" & i & "\" & nebenstelle & "_" & dateicount & ".xml")
                    PrioXMLDoc.DocumentElement.AppendChild(Prio1.ErstelleNod(PrioXMLDoc, Nummer))
                    PrioXMLDoc.Save(tapipfad & "\" & i & "\" & nebenstelle & "_" & dateicount & ".xml")
                Next

                Return True
            End If
        End If

        'unbekannte Nummer
        If Unbekannte = True Then
            ' With Unbekannte False nothing at all is written for an unmatched number.
            For i As Integer = 1 To lizenz
                Dim dateicount As Long = 0
                Do
                    dateicount += 1
                    If dateicount >= 250 Then
                        Exit Do
                    End If
                Loop While System.IO.File.Exists(tapipfad & "\" & i & "\" & nebenstelle & "_" & dateicount & ".xml") = True
                System.IO.Directory.CreateDirectory(tapipfad & "\" & i)
                Call Dateierstellen(tapipfad & "\" & i & "\" & nebenstelle & "_" & dateicount & ".xml")

                MyXMLDoc.Load(tapipfad & "\" & i & "\" & nebenstelle & "_" & dateicount & ".xml")
                MyXMLDoc.DocumentElement.AppendChild(Unbekannt.ErstelleNod(MyXMLDoc, Nummer))
                MyXMLDoc.Save(tapipfad & "\" & i & "\" & nebenstelle & "_" & dateicount & ".xml")
            Next
        End If

        Return False
    End Function

    ''' <summary>
    ''' Handles empty numbers and writes files the same way as sucheNummer, but matches on the
    ''' card's mobile, private and business numbers. A card matches when any field equals the number
    ''' or, failing that, contains it. The first card to match in either way ends the search, so an
    ''' earlier substring hit beats a later exact one. Example: Nummer "123" with card A business
    ''' "0123" ahead of card B mobile "123" gives A. Any uncaught exception returns False.
    ''' </summary>
    Public Function sucheNummerAL(ByVal Nummer As String, ByVal nebenstelle As String, ByVal tapipfad As String, ByVal lizenz As Integer, ByVal Unbekannte As Boolean) As Boolean
        Try

            Dim Unbekannt As New Adresskarte1
            Unbekannt.Angezeigtername = "Unbekannt"

            Dim MyXMLDoc As New XmlDocument

            If Nummer = "" Then
                'unbekannte Nummer
                For i As Integer = 1 To lizenz
                    Dim dateicount As Long = 0
                    Do
                        dateicount += 1
                        If dateicount >= 250 Then
                            Exit Do
                        End If
                    Loop While System.IO.File.Exists(tapipfad & "\" & i & "\" & nebenstelle & "_" & dateicount & ".xml") = True
                    System.IO.Directory.CreateDirectory(tapipfad & "\" & i)
                    Call Dateierstellen(tapipfad & "\" & i & "\" & nebenstelle & "_" & dateicount & ".xml")

                    MyXMLDoc.Load(tapipfad & "\" & i & "\" & nebenstelle & "_" & dateicount & ".xml")
                    MyXMLDoc.DocumentElement.AppendChild(Unbekannt.ErstelleNod(MyXMLDoc, "ohne Nummer"))
                    MyXMLDoc.Save(tapipfad & "\" & i & "\" & nebenstelle & "_" & dateicount & ".xml")
                Next

                Return True
            End If

            Debug.Print("go suche")
            'alle Karten suchen 
            Dim SuchKarte As Adresskarte1 = Nothing
            Dim zähler As Integer = 0
            Try

                Debug.Print("Adresses count " & AdressKarten.Count.ToString)
                For Each karte2 As Adresskarte1 In AdressKarten
                    zähler += 1
                    Try
                        ' An exception for a single card, for example Contains on a field that is
                        ' Nothing, is swallowed by the inner Try, and the loop moves on to the
                        ' next card.
                        If karte2.MobilTel = Nummer Or karte2.PrivatTel = Nummer Or karte2.GeschäftlichTel = Nummer Then

                            Debug.Print("found exact " & karte2.Angezeigtername)
                            SuchKarte = karte2
                            Exit For


                        ElseIf karte2.MobilTel.Contains(Nummer) Or karte2.PrivatTel.Contains(Nummer) Or karte2.GeschäftlichTel.Contains(Nummer) Then

                            Debug.Print("found ca " & karte2.Angezeigtername)
                            SuchKarte = karte2
                            Exit For


                        End If
                    Catch ex As Exception

                    End Try

                Next
            Catch ex As Exception

                ' Catches failures of the enumeration itself; zähler shows how many cards were
                ' reached, and processing continues with whatever SuchKarte holds.
                Debug.Print(zähler.ToString & " <boom in foreach suche " & ex.Message)

            End Try

            ' Printed on every path that gets this far, including when a card was found.
            Debug.Print("no found ")


            If SuchKarte Is Nothing = False Then

                Dim SuchXMLDoc As New XmlDocument

                ' Same per-slot file numbering as in sucheNummer: the first free number below 250,
                ' written into the subfolder tapipfad\i.
                For i As Integer = 1 To lizenz
                    Dim dateicount As Long = 0
                    Do
                        dateicount += 1
                        If dateicount >= 250 Then
                            Exit Do
                        End If
                    Loop While System.IO.File.Exists(tapipfad & "\" & i & "\" & nebenstelle & "_" & dateicount & ".xml") = True
                    System.IO.Directory.CreateDirectory(tapipfad & "\" & i)
                    Call Dateierstellen(tapipfad & "\" & i & "\" & nebenstelle & "_" & dateicount & ".xml")

                    SuchXMLDoc.Load(tapipfad & "\" & i & "\" & nebenstelle & "_" & dateicount & ".xml")
                    SuchXMLDoc.DocumentElement.AppendChild(SuchKarte.ErstelleNod(SuchXMLDoc, Nummer))
                    SuchXMLDoc.Save(tapipfad & "\" & i & "\" & nebenstelle & "_" & dateicount & ".xml")
                Next

                Return True
            End If


            'unbekannte Nummer
            If Unbekannte = True Then
                ' The unknown card carries the searched number as its label here, instead of "ohne
                ' Nummer".
                For i As Integer = 1 To lizenz
                    Dim dateicount As Long = 0
                    Do
                        dateicount += 1
                        If dateicount >= 250 Then
                            Exit Do
                        End If
                    Loop While System.IO.File.Exists(tapipfad & "\" & i & "\" & nebenstelle & "_" & dateicount & ".xml") = True
                    System.IO.Directory.CreateDirectory(tapipfad & "\" & i)
                    Call Dateierstellen(tapipfad & "\" & i & "\" & nebenstelle & "_" & dateicount & ".xml")

                    MyXMLDoc.Load(tapipfad & "\" & i & "\" & nebenstelle & "_" & dateicount & ".xml")
                    MyXMLDoc.DocumentElement.AppendChild(Unbekannt.ErstelleNod(MyXMLDoc, Nummer))
                    MyXMLDoc.Save(tapipfad & "\" & i & "\" & nebenstelle & "_" & dateicount & ".xml")
                Next
            End If

            Return False
        Catch ex As Exception
            Debug.Print("sucheNummerAL->" & ex.Message)

            Return False
        End Try
    End Function

    ''' <summary>
    ''' Creates or overwrites the file as UTF-16 XML with a standalone declaration and an empty root
    ''' element.
    ''' </summary>
    Public Sub Dateierstellen(ByVal Dateipfad As String)
        Dim objXMLw As New XmlTextWriter(Dateipfad, System.Text.Encoding.Unicode)
        'mit WriteStartDocument wird die Sprachkodierung und XML - Version erzeugt 
        objXMLw.WriteStartDocument(True)
        ' This root is the DocumentElement the search methods append card nodes to.
        objXMLw.WriteStartElement("Adresskarten")
        objXMLw.WriteEndElement()
        'mit WriteEndDocument wird die Schleife beendet
        objXMLw.WriteEndDocument()
        'Alle Informationen werden xml-datei geschrieben
        objXMLw.Flush()
        'die Datei wird geschlossen
        objXMLw.Close()
    End Sub

    Public Property Name() As String
        Get
            Return _Name
        End Get
        Set(ByVal Value As String)
            _Name = Value
        End Set
    End Property

    ''' <summary>
    ''' Read by each loader's GetArchive call; the one-argument constructor assigns it.
    ''' </summary>
    Public Property Pfad() As String
        Get
            Return _Pfad
        End Get
        Set(ByVal Value As String)
            _Pfad = Value
        End Set
    End Property

End Class 'Adressbuch
End Namespace
