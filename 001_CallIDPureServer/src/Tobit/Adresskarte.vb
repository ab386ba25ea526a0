' Holds one address book contact with its phone numbers and its postal and web details. It moves
' that contact between the messaging API's address entries, an XML file and number lookups. The
' setters for phone, fax, SMS and voicebox numbers keep only digit characters, so reading from an
' API entry, reading from XML and direct assignment all store numbers the same way. GetNode turns
' a card into an Adresskarte element inside a given document, and the SchreibeAdresse overloads
' load or create a file whose root is Adresskarten, append that element and save. CheckNummer
' compares a caller's number exactly with these stored digit strings.
Imports System.Xml

Namespace Tobit
Public Class AdressKarte
    ''' <summary>
    ''' Fields start as Nothing. The fields behind Privat, Geschäftlich, Mobil, LokaleNebenstelle,
    ''' VoIPNummer, Fax, Fax2, Voicebox and SMS are written only through NummerFiltern, so they hold
    ''' digits, "", or Nothing when the input had no digit.
    ''' </summary>
    Private _Privat As String
    Private _Geschäftlich As String
    Private _Mobil As String
    Private _LokaleNebenstelle As String
    Private _VoIPNummer As String
    ''' <summary>
    ''' Unlike VoIPNummer, this is stored unfiltered, so letters and punctuation survive, and no
    ''' CheckNummer overload compares it.
    ''' </summary>
    Private _VoIPAdresse As String
    Private _VorName As String
    Private _VorName2 As String
    Private _NachName As String
    Private _AngezeigterName As String
    Private _Anrede As String
    Private _Titel As String
    Private _Firma As String
    Private _Straße As String
    Private _PLZ As String
    Private _Ort As String
    Private _Land As String
    Private _BundesLand As String
    Private _GeburtsDatum As String
    Private _Website As String
    Private _Email As String
    Private _Email2 As String
    Private _Fax As String
    Private _Fax2 As String
    Private _VoiceBox As String
    Private _SMS As String
    Private _Zusatz As String
    ''' <summary>
    ''' Adressbuch and UncPfad are not filled from an API entry; they keep whatever was assigned and
    ''' only travel through the XML methods.
    ''' </summary>
    Private _AdressBuch As String
    Private _UncPfad As String

    Public Property Privat() As String
        Get
            Return _Privat
        End Get
        Set(ByVal Value As String)
            ' Example: "+49 (30) 1234-5" is stored as "493012345", so the leading plus and every
            ' separator are lost.
            _Privat = NummerFiltern(Value)
        End Set
    End Property
    Public Property Geschäftlich() As String
        Get
            Return _Geschäftlich
        End Get
        Set(ByVal Value As String)
            _Geschäftlich = NummerFiltern(Value)
        End Set
    End Property
    ''' <summary>
    ''' Declared without a type, so the property is Object; the setter's value is converted to
    ''' String when passed to NummerFiltern.
    ''' </summary>
    Public Property LokaleNebenstelle()
        Get
            Return _LokaleNebenstelle
        End Get
        Set(ByVal Value)
            _LokaleNebenstelle = NummerFiltern(Value)
        End Set
    End Property
    Public Property VoIPNummer() As String
        Get
            Return _VoIPNummer
        End Get
        Set(ByVal Value As String)
            _VoIPNummer = NummerFiltern(Value)
        End Set
    End Property
    Public Property VoIPAdresse() As String
        Get
            Return _VoIPAdresse
        End Get
        Set(ByVal Value As String)
            _VoIPAdresse = Value
        End Set
    End Property
    Public Property Mobil() As String
        Get
            Return _Mobil
        End Get
        Set(ByVal Value As String)
            _Mobil = NummerFiltern(Value)
        End Set
    End Property
    Public Property Vorname() As String
        Get
            Return _VorName
        End Get
        Set(ByVal Value As String)
            _VorName = Value
        End Set
    End Property
    Public Property Vorname2() As String
        Get
            Return _VorName2
        End Get
        Set(ByVal Value As String)
            _VorName2 = Value
        End Set
    End Property
    Public Property Nachname() As String
        Get
            Return _NachName
        End Get
        Set(ByVal Value As String)
            _NachName = Value
        End Set
    End Property
    Public Property Angezeigtername() As String
        Get
            Return _AngezeigterName
        End Get
        Set(ByVal Value As String)
            _AngezeigterName = Value
        End Set
    End Property
    Public Property Anrede() As String
        Get
            Return _Anrede
        End Get
        Set(ByVal Value As String)
            _Anrede = Value
        End Set
    End Property
    Public Property Titel() As String
        Get
            Return _Titel
        End Get
        Set(ByVal Value As String)
            _Titel = Value
        End Set
    End Property
    Public Property Firma() As String
        Get
            Return _Firma
        End Get
        Set(ByVal Value As String)
            _Firma = Value
        End Set
    End Property
    Public Property Straße() As String
        Get
            Return _Straße
        End Get
        Set(ByVal Value As String)
            _Straße = Value
        End Set
    End Property
    Public Property PLZ() As String
        Get
            Return _PLZ
        End Get
        Set(ByVal Value As String)
            _PLZ = Value
        End Set
    End Property
    Public Property Ort() As String
        Get
            Return _Ort
        End Get
        Set(ByVal Value As String)
            _Ort = Value
        End Set
    End Property
    Public Property Land() As String
        Get
            Return _Land
        End Get
        Set(ByVal Value As String)
            _Land = Value
        End Set
    End Property
    Public Property Bundesland() As String
        Get
            Return _BundesLand
        End Get
        Set(ByVal Value As String)
            _BundesLand = Value
        End Set
    End Property
    Public Property Geburtsdatum() As String
        Get
            Return _GeburtsDatum
        End Get
        Set(ByVal Value As String)
            _GeburtsDatum = Value
        End Set
    End Property
    Public Property Website() As String
        Get
            Return _Website
        End Get
        Set(ByVal Value As String)
            _Website = Value
        End Set
    End Property
    Public Property Email() As String
        Get
            Return _Email
        End Get
        Set(ByVal Value As String)
            _Email = Value
        End Set
    End Property
    Public Property Email2() As String
        Get
            Return _Email2
        End Get
        Set(ByVal Value As String)
            _Email2 = Value
        End Set
    End Property
    Public Property Fax() As String
        Get
            Return _Fax
        End Get
        Set(ByVal Value As String)
            _Fax = NummerFiltern(Value)
        End Set
    End Property
    Public Property Fax2() As String
        Get
            Return _Fax2
        End Get
        Set(ByVal Value As String)
            _Fax2 = NummerFiltern(Value)
        End Set
    End Property
    Public Property Voicebox() As String
        Get
            Return _VoiceBox
        End Get
        Set(ByVal Value As String)
            _VoiceBox = NummerFiltern(Value)
        End Set
    End Property
    Public Property SMS() As String
        Get
            Return _SMS
        End Get
        Set(ByVal Value As String)
            _SMS = NummerFiltern(Value)
        End Set
    End Property
    Public Property Zusatz() As String
        Get
            Return _Zusatz
        End Get
        Set(ByVal Value As String)
            _Zusatz = Value
        End Set
    End Property
    Public Property Adressbuch() As String
        Get
            Return _AdressBuch
        End Get
        Set(ByVal Value As String)
            _AdressBuch = Value
        End Set
    End Property
    Public Property Uncpfad() As String
        Get
            Return _UncPfad
        End Get
        Set(ByVal Value As String)
            _UncPfad = Value
        End Set
    End Property
    ''' <summary>
    ''' Walks the input and appends each character that IsNumeric accepts. Both Nothing and "" take
    ''' the Else branch, because VB string comparison treats Nothing as empty, and both yield "". A
    ''' non-empty input with no digit, such as "n/a", leaves ZahlenListe unassigned and returns
    ''' Nothing rather than "".
    ''' </summary>
    Public Function NummerFiltern(ByVal Value As String) As String
        Dim ZahlenListe As String
        If Value <> Nothing Then
            Dim i As Integer
            For i = 0 To Value.Length() - 1
                If IsNumeric(Value.Chars(i)) Then
                    ' Concatenating onto a Nothing string acts as if it were "", so the first
                    ' digit starts the result.
                    ZahlenListe += Value.Chars(i)
                End If
            Next
            Return ZahlenListe
        Else
            Return ""
        End If
    End Function
    ''' <summary>
    ''' Leaves every field Nothing until properties are assigned or a LeseAdresse overload is
    ''' called.
    ''' </summary>
    Public Sub New() ' Standartkonstruktor
    End Sub
    Public Sub New(ByVal MessageItem2 As DvApi32.MessageItem2) 'Konstruktur eines MessageItem2
        LeseAdresse(MessageItem2)
    End Sub
    ''' <summary>
    ''' Throws if the node lacks any attribute or child element that LeseAdresse looks up, so no
    ''' half-filled card is returned.
    ''' </summary>
    Public Sub New(ByVal XmlNode As XmlNode)
        LeseAdresse(XmlNode)
    End Sub

    ''' <summary>
    ''' Creates the element with xmlDoc as its owner but does not attach it; the caller must append
    ''' it within that same document. Numbers go into attributes and every other field into a child
    ''' element. LeseAdresse(XmlNode) must use these exact names: for example, Vorname2 is written
    ''' as altVorname and Straße as Strasse.
    ''' </summary>
    Public Function GetNode(ByVal xmlDoc As XmlDocument) As XmlNode
        Dim XmlNode As XmlElement

        Dim XmlAdresskarte As XmlElement = xmlDoc.CreateElement("Adresskarte")
        ' Reading these digit strings back passes them through the setters again, which leaves
        ' digit-only values unchanged.
        XmlAdresskarte.SetAttribute("Privat", Privat)
        XmlAdresskarte.SetAttribute("Geschäftlich", Geschäftlich)
        XmlAdresskarte.SetAttribute("Mobil", Mobil)
        ' The reader uses the same spelling, Lokalenebenstelle; the Object property is converted
        ' to String here.
        XmlAdresskarte.SetAttribute("Lokalenebenstelle", LokaleNebenstelle)
        XmlAdresskarte.SetAttribute("VoIPNummer", VoIPNummer)
        XmlAdresskarte.SetAttribute("VoIPAdresse", VoIPAdresse)

        XmlNode = xmlDoc.CreateElement("Nachname")
        XmlNode.InnerText = Nachname
        XmlAdresskarte.AppendChild(XmlNode)

        XmlNode = xmlDoc.CreateElement("Vorname")
        XmlNode.InnerText = Vorname
        XmlAdresskarte.AppendChild(XmlNode)

        XmlNode = xmlDoc.CreateElement("altVorname")
        XmlNode.InnerText = Vorname2
        XmlAdresskarte.AppendChild(XmlNode)

        XmlNode = xmlDoc.CreateElement("Angezeigtername")
        XmlNode.InnerText = Angezeigtername
        XmlAdresskarte.AppendChild(XmlNode)

        XmlNode = xmlDoc.CreateElement("Anrede")
        XmlNode.InnerText = Anrede
        XmlAdresskarte.AppendChild(XmlNode)

        XmlNode = xmlDoc.CreateElement("Titel")
        XmlNode.InnerText = Titel
        XmlAdresskarte.AppendChild(XmlNode)

        XmlNode = xmlDoc.CreateElement("Firma")
        XmlNode.InnerText = Firma
        XmlAdresskarte.AppendChild(XmlNode)

        XmlNode = xmlDoc.CreateElement("Strasse")
        XmlNode.InnerText = Straße
        XmlAdresskarte.AppendChild(XmlNode)

        XmlNode = xmlDoc.CreateElement("PLZ")
        XmlNode.InnerText = PLZ
        XmlAdresskarte.AppendChild(XmlNode)

        XmlNode = xmlDoc.CreateElement("Ort")
        XmlNode.InnerText = Ort
        XmlAdresskarte.AppendChild(XmlNode)

        XmlNode = xmlDoc.CreateElement("Land")
        XmlNode.InnerText = Land
        XmlAdresskarte.AppendChild(XmlNode)

        XmlNode = xmlDoc.CreateElement("Bundesland")
        XmlNode.InnerText = Bundesland
        XmlAdresskarte.AppendChild(XmlNode)

        XmlNode = xmlDoc.CreateElement("Vorname")
        XmlNode.InnerText = Vorname
        XmlAdresskarte.AppendChild(XmlNode)

        XmlNode = xmlDoc.CreateElement("Geburtsdatum")
        XmlNode.InnerText = Geburtsdatum
        XmlAdresskarte.AppendChild(XmlNode)

        XmlNode = xmlDoc.CreateElement("Website")
        XmlNode.InnerText = Website
        XmlAdresskarte.AppendChild(XmlNode)

        XmlNode = xmlDoc.CreateElement("Email")
        XmlNode.InnerText = Email
        XmlAdresskarte.AppendChild(XmlNode)

        XmlNode = xmlDoc.CreateElement("Email2")
        XmlNode.InnerText = Email2
        XmlAdresskarte.AppendChild(XmlNode)

        XmlNode = xmlDoc.CreateElement("Fax")
        XmlNode.InnerText = Fax
        XmlAdresskarte.AppendChild(XmlNode)

        XmlNode = xmlDoc.CreateElement("Fax2")
        XmlNode.InnerText = Fax2
        XmlAdresskarte.AppendChild(XmlNode)

        XmlNode = xmlDoc.CreateElement("Voicebox")
        XmlNode.InnerText = Voicebox
        XmlAdresskarte.AppendChild(XmlNode)

        XmlNode = xmlDoc.CreateElement("SMS")
        XmlNode.InnerText = SMS
        XmlAdresskarte.AppendChild(XmlNode)

        XmlNode = xmlDoc.CreateElement("Zusatz")
        XmlNode.InnerText = Zusatz
        XmlAdresskarte.AppendChild(XmlNode)

        XmlNode = xmlDoc.CreateElement("Adressbuch")
        XmlNode.InnerText = Adressbuch
        XmlAdresskarte.AppendChild(XmlNode)

        XmlNode = xmlDoc.CreateElement("UncPfad")
        XmlNode.InnerText = Uncpfad
        XmlAdresskarte.AppendChild(XmlNode)

        Return XmlAdresskarte
    End Function
    ''' <summary>
    ''' Opening an XmlTextWriter on a path creates or overwrites the file, so any cards already in
    ''' it are lost. It writes a UTF-16 declaration marked standalone and an empty Adresskarten
    ''' root, which gives Load a document whose DocumentElement can take appended cards.
    ''' </summary>
    Public Sub Dateierstellen(ByVal Dateipfad As String) 'Erstellt eine Leere XmlDatei mit minimalinhalt!

        Dim xWriter As XmlTextWriter = New XmlTextWriter(Dateipfad, System.Text.Encoding.Unicode)

        xWriter.WriteStartDocument(True)

        xWriter.WriteStartElement("Adresskarten")

        xWriter.WriteEndElement()

        xWriter.WriteEndDocument()
        xWriter.Flush()
        ' Closing releases the file so that the Load that follows in SchreibeAdresse can open it.
        xWriter.Close()
    End Sub
    ''' <summary>
    ''' Appends this card to whatever the file holds; nothing checks for an existing entry, so two
    ''' calls store two identical elements.
    ''' </summary>
    Public Sub SchreibeAdresse(ByVal Dateipfad As String) 'Schreibt Sich selbst in eine Xml Datei.

        If IO.File.Exists(Dateipfad) = False Then Dateierstellen(Dateipfad)
        Dim xmlDoc As XmlDocument = New XmlDocument
        xmlDoc.Load(Dateipfad)
        Dim pNode As XmlNode
        pNode = GetNode(xmlDoc)
        xmlDoc.DocumentElement.AppendChild(pNode)
        xmlDoc.Save(Dateipfad)
    End Sub
    ''' <summary>
    ''' With Anhängen True the existing cards are kept and this one is appended; with False the file
    ''' is first replaced by an empty root, so it ends up holding only this card. A missing file is
    ''' created in either case.
    ''' </summary>
    Public Sub SchreibeAdresse(ByVal Dateipfad As String, ByVal Anhängen As Boolean) 'Schreibt Sich selbst in eine Xml Datei.
        Dim xmlDoc As New XmlDocument
        If Not (IO.File.Exists(Dateipfad)) Then
            Dateierstellen(Dateipfad)
        Else
            xmlDoc.Load(Dateipfad)
            ' RemoveAll only clears the copy just loaded into memory; the file is rewritten empty
            ' on disk and then reloaded below.
            If Not (Anhängen) Then
                xmlDoc.RemoveAll()
                Dateierstellen(Dateipfad)
            End If
        End If
        ' Every branch arrives here with a well-formed file on disk, so one Load serves both the
        ' new-file and the existing-file cases.
        xmlDoc.Load(Dateipfad)
        SchreibeAdresse(xmlDoc)
        xmlDoc.Save(Dateipfad)
    End Sub
    ''' <summary>
    ''' Changes only the document in memory and does not save it; without a root element
    ''' DocumentElement is Nothing and the call throws.
    ''' </summary>
    Public Sub SchreibeAdresse(ByVal xmlDoc As XmlDocument)
        xmlDoc.DocumentElement.AppendChild(GetNode(xmlDoc))
    End Sub
    ''' <summary>
    ''' Reads a node as GetNode writes it: the numbers from attributes, the other fields from child
    ''' elements. A missing attribute or element makes the lookup return Nothing and the access
    ''' throw. Values go through the property setters, so number fields are filtered again on read.
    ''' </summary>
    Public Sub LeseAdresse(ByVal XmlNode As System.Xml.XmlNode) 'Bild das Element aus der Xml Datei aus.
        Geschäftlich = XmlNode.Attributes("Geschäftlich").Value.ToString
        Privat = XmlNode.Attributes("Privat").Value.ToString
        Mobil = XmlNode.Attributes("Mobil").Value.ToString
        LokaleNebenstelle = XmlNode.Attributes("Lokalenebenstelle").Value.ToString
        VoIPNummer = XmlNode.Attributes("VoIPNummer").Value.ToString
        VoIPAdresse = XmlNode.Attributes("VoIPAdresse").Value.ToString
        ' The indexer returns the first child element with the given name.
        Vorname = XmlNode("Vorname").InnerText
        Vorname2 = XmlNode("altVorname").InnerText
        Nachname = XmlNode("Nachname").InnerText
        Angezeigtername = XmlNode("Angezeigtername").InnerText
        Anrede = XmlNode("Anrede").InnerText
        Titel = XmlNode("Titel").InnerText
        Firma = XmlNode("Firma").InnerText
        Straße = XmlNode("Strasse").InnerText
        PLZ = XmlNode("PLZ").InnerText
        Ort = XmlNode("Ort").InnerText
        Land = XmlNode("Land").InnerText
        Bundesland = XmlNode("Bundesland").InnerText
        Geburtsdatum = XmlNode("Geburtsdatum").InnerText
        Website = XmlNode("Website").InnerText
        Email = XmlNode("Email").InnerText
        Email2 = XmlNode("Email2").InnerText
        Fax = XmlNode("Fax").InnerText
        Fax2 = XmlNode("Fax2").InnerText
        Voicebox = XmlNode("Voicebox").InnerText
        SMS = XmlNode("SMS").InnerText
        Zusatz = XmlNode("Zusatz").InnerText
        Adressbuch = XmlNode("Adressbuch").InnerText
        Uncpfad = XmlNode("UncPfad").InnerText
    End Sub
    ''' <summary>
    ''' Fills the card from an address book entry with the fields Adresskarte1's constructor reads.
    ''' Number fields pass through the filtering setters.
    ''' </summary>
    Public Sub LeseAdresse(ByVal Item As DvApi32.MessageItem2)
        ' Each Value is converted implicitly to String for the property; if a field value cannot
        ' be converted, this throws and leaves the card partly filled.
        Vorname = Item.Fields(MessageItem2.Msg2Fields.FirstName).Value
        Vorname2 = Item.Fields(MessageItem2.Msg2Fields.MiddleInitial).Value
        Nachname = Item.Fields(MessageItem2.Msg2Fields.LastName).Value
        Angezeigtername = Item.Fields(MessageItem2.Msg2Fields.ShowName).Value
        Anrede = Item.Fields(MessageItem2.Msg2Fields.Salutation).Value
        Titel = Item.Fields(MessageItem2.Msg2Fields.Title).Value
        Geburtsdatum = Item.Fields(MessageItem2.Msg2Fields.DayOfBirth).Value
        Firma = Item.Fields(MessageItem2.Msg2Fields.Company).Value
        Straße = Item.Fields(MessageItem2.Msg2Fields.Street).Value
        PLZ = Item.Fields(MessageItem2.Msg2Fields.PostalCode).Value
        Ort = Item.Fields(MessageItem2.Msg2Fields.City).Value
        Bundesland = Item.Fields(MessageItem2.Msg2Fields.State).Value
        Land = Item.Fields(MessageItem2.Msg2Fields.Country).Value
        Website = Item.Fields(MessageItem2.Msg2Fields.WebSite).Value
        ' Phone fields pass through NummerFiltern, so an entry's "030 / 123 45" is stored as
        ' "03012345".
        Geschäftlich = Item.Fields(MessageItem2.Msg2Fields.PhoneOffice).Value
        Mobil = Item.Fields(MessageItem2.Msg2Fields.PhoneMobile).Value
        Privat = Item.Fields(MessageItem2.Msg2Fields.PhonePrivate).Value
        ' The entry supplies no extension or VoIP values, so these are cleared. NummerFiltern("")
        ' returns "", which makes both number fields empty strings; as a result, CheckNummer("")
        ' matches every card read this way.
        LokaleNebenstelle = ""
        VoIPNummer = ""
        VoIPAdresse = ""
        Email = Item.Fields(MessageItem2.Msg2Fields.eMail).Value
        Email2 = Item.Fields(MessageItem2.Msg2Fields.eMail2).Value
        Fax = Item.Fields(MessageItem2.Msg2Fields.FaxNumber).Value
        Fax2 = Item.Fields(MessageItem2.Msg2Fields.FaxNumber2).Value
        Voicebox = Item.Fields(MessageItem2.Msg2Fields.VoiceBox).Value
        SMS = Item.Fields(MessageItem2.Msg2Fields.SMSNumber).Value
        Zusatz = Item.Fields(MessageItem2.Msg2Fields.Notes).Value
    End Sub
    ''' <summary>
    ''' Uses exact string equality against Privat, Geschäftlich, Mobil and VoIPNummer. Because
    ''' stored numbers hold digits only, a caller's "030-12345" does not match a stored "03012345"
    ''' unless it is filtered first, for example with NummerFiltern. A field holding Nothing equals
    ''' "".
    ''' </summary>
    Public Function CheckNummer(ByVal Nummer As String) As Boolean
        'Überprüft, ob die Nummer in der Adresse enthalten ist.
        If Privat = Nummer Or Geschäftlich = Nummer Or Mobil = Nummer Or VoIPNummer = Nummer Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Adds Fax and Fax2 to the comparison. The MitFaxNummern argument is not read, so choosing
    ''' this overload is what widens the check, even when False is passed.
    ''' </summary>
    Public Function CheckNummer(ByVal Nummer As String, ByVal MitFaxNummern As Boolean) As Boolean
        'Überprüft, ob die Nummer in der Adresse enthalten ist.
        If Privat = Nummer Or Geschäftlich = Nummer Or Mobil = Nummer Or VoIPNummer = Nummer Or Fax = Nummer Or Fax2 = Nummer Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Compares eight number fields, including SMS and Voicebox; neither Boolean is read, and no
    ''' overload compares LokaleNebenstelle.
    ''' </summary>
    Public Function CheckNummer(ByVal Nummer As String, ByVal MitFaxNummern As Boolean, ByVal MitSmsuVoice As Boolean) As Boolean
        'Überprüft, ob die Nummer in der Adresse enthalten ist.
        If Privat = Nummer Or Geschäftlich = Nummer Or Mobil = Nummer Or VoIPNummer = Nummer Or Fax = Nummer Or Fax2 = Nummer Or SMS = Nummer Or Voicebox = Nummer Then
            Return True
        Else
            Return False
        End If
    End Function
End Class
End Namespace
