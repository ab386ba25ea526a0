' Holds one address card's contact data, moves it between a DvApi32 MessageItem2, a saved XML file
' and XML nodes, and scores how closely a phone number matches the card. A card is filled either
' from a MessageItem2, optionally with a picture attachment path rebuilt under a given root, or
' from an XML file whose element names are those ErstelleNod writes. Each phone, fax, extension
' and VoIP-number setter passes its value through NummerFiltern, so those fields hold digit
' strings, which the matching code relies on. sucheNummer scores the business, private and mobile
' numbers with PrüfeTelefonnummer, keeps the lowest score in _SuchKat and reports a match unless
' that score is 100.
Imports DvApi32
Imports System.Xml

Namespace Tobit
''' <summary>
''' A mutable holder: apart from the digit filtering in some setters, no property checks or rejects
''' what it is given, so any field may be Nothing.
''' </summary>
Public Class Adresskarte1
#Region " 				Declarations "
    Private _ID As String
    Private _Vorname As String
    Private _AltVorname As String
    Private _NachName As String
    Private _AngezeigterName As String
    Private _Anrede As String
    Private _Titel As String
    Private _GeburtsDatum As String
    Private _Firma As String
    Private _Strasse As String
    Private _PLZ As String
    Private _Ort As String
    Private _BundesLand As String
    Private _Land As String
    Private _WebSite As String
    ''' <summary>
    ''' This field and the other phone, fax, extension and VoIP-number fields are written here only
    ''' through their property setters, so each holds the output of NummerFiltern: digits only, an
    ''' empty string, or Nothing when the input had no digits.
    ''' </summary>
    Private _GeschäftlichTel As String
    Private _PrivatTel As String
    Private _MobilTel As String
    Private _LokaleNebenstelle As String
    Private _VoIPNummer As String
    Private _VoIPAdresse As String
    Private _eMail As String
    Private _alteMail As String
    Private _Fax As String
    Private _altFax As String
    Private _VoiceBox As String
    Private _SmsPager As String
    Private _Zusatz As String
    Private _Bild As String
    Private _Pos As String

    ''' <summary>
    ''' Lower means a closer match; 1 is an identical number and 100 means no match at all.
    ''' </summary>
    Private _SuchKat As Integer
#End Region
#Region " 				Properties "
    Public Property [ID]() As String
        Get
            Return _ID
        End Get
        Set(ByVal Value As String)
            _ID = Value
        End Set
    End Property
    Public Property Vorname() As String
        Get
            Return _Vorname
        End Get
        Set(ByVal Value As String)
            _Vorname = Value
        End Set
    End Property
    Public Property Vorname2() As String
        Get
            Return _AltVorname
        End Get
        Set(ByVal Value As String)
            _AltVorname = Value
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
    Public Property Geburtsdatum() As String
        Get
            Return _GeburtsDatum
        End Get
        Set(ByVal Value As String)
            _GeburtsDatum = Value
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
    Public Property Strasse() As String
        Get
            Return _Strasse
        End Get
        Set(ByVal Value As String)
            _Strasse = Value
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
    Public Property Bundesland() As String
        Get
            Return _BundesLand
        End Get
        Set(ByVal Value As String)
            _BundesLand = Value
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
    Public Property Website() As String
        Get
            Return _WebSite
        End Get
        Set(ByVal Value As String)
            _WebSite = Value
        End Set
    End Property
    Public Property GeschäftlichTel() As String
        Get
            Return _GeschäftlichTel
        End Get
        Set(ByVal Value As String)
            ' Because of the filtering, reading back can differ from what was set: "+49 30 1234"
            ' becomes " 30 1234", then "0 30 1234", and is stored as "0301234".
            _GeschäftlichTel = NummerFiltern(Value)
        End Set
    End Property
    Public Property PrivatTel() As String
        Get
            Return _PrivatTel
        End Get
        Set(ByVal Value As String)
            _PrivatTel = NummerFiltern(Value)
        End Set
    End Property
    Public Property MobilTel() As String
        Get
            Return _MobilTel
        End Get
        Set(ByVal Value As String)
            _MobilTel = NummerFiltern(Value)
        End Set
    End Property

    Public Property LokaleNebenstelle() As String
        Get
            Return _LokaleNebenstelle
        End Get
        Set(ByVal Value As String)
            ' Filtered like the phone numbers, although sucheNummer never compares this field.
            _LokaleNebenstelle = NummerFiltern(Value)
        End Set
    End Property

    Public Property VoIPnummer() As String
        Get
            Return _VoIPNummer
        End Get
        Set(ByVal Value As String)
            ' The number is filtered but VoIPadresse below is stored as given, so the address may
            ' keep letters and separators.
            _VoIPNummer = NummerFiltern(Value)
        End Set
    End Property
    Public Property VoIPadresse() As String
        Get
            Return _VoIPAdresse
        End Get
        Set(ByVal Value As String)
            _VoIPAdresse = Value
        End Set
    End Property
    Public Property Email() As String
        Get
            Return _eMail
        End Get
        Set(ByVal Value As String)
            _eMail = Value
        End Set
    End Property
    Public Property Email2() As String
        Get
            Return _alteMail
        End Get
        Set(ByVal Value As String)
            _alteMail = Value
        End Set
    End Property
    Public Property Fax() As String
        Get
            Return _Fax
        End Get
        Set(ByVal Value As String)
            ' Both fax numbers are filtered for storage only; sucheNummer does not score them.
            _Fax = NummerFiltern(Value)
        End Set
    End Property
    Public Property Fax2() As String
        Get
            Return _altFax
        End Get
        Set(ByVal Value As String)
            _altFax = NummerFiltern(Value)
        End Set
    End Property
    Public Property VoiceBox() As String
        Get
            Return _VoiceBox
        End Get
        Set(ByVal Value As String)
            _VoiceBox = Value
        End Set
    End Property
    Public Property SmsPager() As String
        Get
            Return _SmsPager
        End Get
        Set(ByVal Value As String)
            _SmsPager = Value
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
    Public Property Bild() As String
        Get
            Return _Bild
        End Get
        Set(ByVal Value As String)
            _Bild = Value
        End Set
    End Property

    ''' <summary>
    ''' Declared without a type, so it returns Object. It holds the score from the last sucheNummer
    ''' call as a number, so Adressbuch.sucheNummer compares scores by value. It is 0 until
    ''' sucheNummer has run.
    ''' </summary>
    Public ReadOnly Property SuchKat()
        Get
            Return _SuchKat
        End Get
    End Property
    Public Property Pos() As String
        Get
            Return _Pos
        End Get
        Set(ByVal Value As String)
            _Pos = Value
        End Set
    End Property
    ''' <summary>
    ''' Normalises a number to digits so stored and incoming numbers can be compared as plain
    ''' strings; it is public, so callers can prepare a search number the same way.
    ''' </summary>
    Public Function NummerFiltern(ByVal Value As String) As String
        Dim Gefiltert As String
        ' VB compares a String against Nothing as against "", so both Nothing and an empty string
        ' take the else branch and give "".
        If Not Value = Nothing Then
            ' Only a leading "+49" is rewritten to the national "0"; any other prefix, such as
            ' "0049", just loses its non-digit characters and keeps its digits.
            If Value.StartsWith("+49") Then
                Value = Value.Remove(0, 3)
                Value = "0" & Value
            End If
            Dim i As Integer
            ' Keeps each character IsNumeric accepts on its own, so spaces, dashes, slashes and
            ' parentheses are dropped while digits keep their order.
            For i = 0 To Value.Length - 1
                If IsNumeric(Value.Chars(i)) Then
                    Gefiltert &= Value.Chars(i)
                End If
            Next
            ' Gefiltert is only assigned when a digit is found, so input with no digits at all,
            ' such as "n/a", returns Nothing rather than "".
            Return Gefiltert
        Else
            Return ""
        End If

    End Function

#End Region

#Region " 				Konstruktoren "
    Public Sub New()

    End Sub
    ''' <summary>
    ''' Reads the card from a message item; the phone and fax values pass through the filtering
    ''' setters, and Pos and Bild stay Nothing.
    ''' </summary>
    Public Sub New(ByVal Item As DvApi32.MessageItem2)
        ID = Item.Fields(MessageItem2.Msg2Fields.FileName).Value
        Vorname = Item.Fields(MessageItem2.Msg2Fields.FirstName).Value
        Vorname2 = Item.Fields(MessageItem2.Msg2Fields.MiddleInitial).Value
        Nachname = Item.Fields(MessageItem2.Msg2Fields.LastName).Value
        Angezeigtername = Item.Fields(MessageItem2.Msg2Fields.ShowName).Value
        Anrede = Item.Fields(MessageItem2.Msg2Fields.Salutation).Value
        Titel = Item.Fields(MessageItem2.Msg2Fields.Title).Value
        Geburtsdatum = Item.Fields(MessageItem2.Msg2Fields.DayOfBirth).Value
        Firma = Item.Fields(MessageItem2.Msg2Fields.Company).Value
        Strasse = Item.Fields(MessageItem2.Msg2Fields.Street).Value
        PLZ = Item.Fields(MessageItem2.Msg2Fields.PostalCode).Value
        Ort = Item.Fields(MessageItem2.Msg2Fields.City).Value
        Bundesland = Item.Fields(MessageItem2.Msg2Fields.State).Value
        Land = Item.Fields(MessageItem2.Msg2Fields.Country).Value
        Website = Item.Fields(MessageItem2.Msg2Fields.WebSite).Value
        GeschäftlichTel = Item.Fields(MessageItem2.Msg2Fields.PhoneOffice).Value
        MobilTel = Item.Fields(MessageItem2.Msg2Fields.PhoneMobile).Value
        PrivatTel = Item.Fields(MessageItem2.Msg2Fields.PhonePrivate).Value
        ' The item offers no source for the local extension or VoIP data, so they are set to empty
        ' strings.
        LokaleNebenstelle = ""
        VoIPnummer = ""
        VoIPadresse = ""
        Email = Item.Fields(MessageItem2.Msg2Fields.eMail).Value
        Email2 = Item.Fields(MessageItem2.Msg2Fields.eMail2).Value
        Fax = Item.Fields(MessageItem2.Msg2Fields.FaxNumber).Value
        Fax2 = Item.Fields(MessageItem2.Msg2Fields.FaxNumber2).Value
        VoiceBox = Item.Fields(MessageItem2.Msg2Fields.VoiceBox).Value
        SmsPager = Item.Fields(MessageItem2.Msg2Fields.SMSNumber).Value
        Zusatz = Item.Fields(MessageItem2.Msg2Fields.Notes).Value
    End Sub
    ''' <summary>
    ''' Same mapping as the constructor above, plus the record position and a picture path rebuilt
    ''' under DavidRoot.
    ''' </summary>
    Public Sub New(ByVal Item As DvApi32.MessageItem2, ByVal Adresse As Address, ByVal DavidRoot As String)
        ID = Item.Fields(MessageItem2.Msg2Fields.FileName).Value
        Vorname = Item.Fields(MessageItem2.Msg2Fields.FirstName).Value
        Vorname2 = Item.Fields(MessageItem2.Msg2Fields.MiddleInitial).Value
        Nachname = Item.Fields(MessageItem2.Msg2Fields.LastName).Value
        Angezeigtername = Item.Fields(MessageItem2.Msg2Fields.ShowName).Value
        Anrede = Item.Fields(MessageItem2.Msg2Fields.Salutation).Value
        Titel = Item.Fields(MessageItem2.Msg2Fields.Title).Value
        Geburtsdatum = Item.Fields(MessageItem2.Msg2Fields.DayOfBirth).Value
        Firma = Item.Fields(MessageItem2.Msg2Fields.Company).Value
        Strasse = Item.Fields(MessageItem2.Msg2Fields.Street).Value
        PLZ = Item.Fields(MessageItem2.Msg2Fields.PostalCode).Value
        Ort = Item.Fields(MessageItem2.Msg2Fields.City).Value
        Bundesland = Item.Fields(MessageItem2.Msg2Fields.State).Value
        Land = Item.Fields(MessageItem2.Msg2Fields.Country).Value
        Website = Item.Fields(MessageItem2.Msg2Fields.WebSite).Value
        GeschäftlichTel = Item.Fields(MessageItem2.Msg2Fields.PhoneOffice).Value
        MobilTel = Item.Fields(MessageItem2.Msg2Fields.PhoneMobile).Value
        PrivatTel = Item.Fields(MessageItem2.Msg2Fields.PhonePrivate).Value
        LokaleNebenstelle = ""
        VoIPnummer = ""
        VoIPadresse = ""
        Email = Item.Fields(MessageItem2.Msg2Fields.eMail).Value
        Email2 = Item.Fields(MessageItem2.Msg2Fields.eMail2).Value
        Fax = Item.Fields(MessageItem2.Msg2Fields.FaxNumber).Value
        Fax2 = Item.Fields(MessageItem2.Msg2Fields.FaxNumber2).Value
        VoiceBox = Item.Fields(MessageItem2.Msg2Fields.VoiceBox).Value
        SmsPager = Item.Fields(MessageItem2.Msg2Fields.SMSNumber).Value
        Zusatz = Item.Fields(MessageItem2.Msg2Fields.Notes).Value
        ' Only this constructor sets Pos, and only the two-argument ErstelleNod writes it out.
        Pos = Item.Fields(MessageItem2.Msg2Fields.RecNo).Value
        Try
            ' Only the first attachment is looked at, and only when its FileType is one of the
            ' four picture types listed; otherwise Bild stays Nothing.
            If Item.Attachments.Count > 0 Then
                If Item.Attachments.Item(0).FileType = "GIF" Or Item.Attachments.Item(0).FileType = "JPG" Or Item.Attachments.Item(0).FileType = "BMP" Or Item.Attachments.Item(0).FileType = "PNG" Then

                    Bild = Item.Attachments.Item(0)._Path
                    Dim Archive As Boolean = False
                    Dim BildArray() As String = Bild.Split("\")
                    Dim NeueBild As String = DavidRoot
                    For BildArrayCount As Integer = 0 To BildArray.Length - 1
                        If BildArray(BildArrayCount).ToLower = "archive" Or Archive = True Then
                            NeueBild &= "\" & BildArray(BildArrayCount)
                            Archive = True
                        End If
                    Next
                    Bild = NeueBild
                End If
            End If
        Catch exp As Exception
            ' Any exception in the attachment block only prints to debug output; the fields set
            ' above are kept, and Bild keeps whatever value it had when the exception occurred.
            Debug.Print("boooooom")

        End Try
    End Sub
    ''' <summary>
    ''' Loads a card saved in the layout ErstelleNod writes; Load is not guarded, so a missing file
    ''' or malformed XML throws out of the constructor.
    ''' </summary>
    Public Sub New(ByVal Dateipfad As String)
        Dim xmlDoc As New Xml.XmlDocument
        With xmlDoc
            .Load(Dateipfad)

            Dim nodeList As XmlNodeList
            Dim adkNod As XmlNode
            ' Takes the first Adresskarte element anywhere in the document; with none, adkNod is
            ' Nothing and the reads below throw.
            nodeList = .GetElementsByTagName("Adresskarte")
            adkNod = nodeList.Item(0)
            ' ID is read as an attribute and every other value as a child element, as ErstelleNod
            ' writes them. A missing one makes the lookup return Nothing, and the access then
            ' throws. Pos is not read here and stays Nothing.
            ID = adkNod.Attributes("ID").Value.ToString
            Vorname = adkNod("Vorname").InnerText
            Vorname2 = adkNod("altVorname").InnerText
            Nachname = adkNod("Nachname").InnerText
            Angezeigtername = adkNod("Angezeigtername").InnerText
            Anrede = adkNod("Anrede").InnerText
            Titel = adkNod("Titel").InnerText
            Geburtsdatum = adkNod("Geburtsdatum").InnerText
            Firma = adkNod("Firma").InnerText
            Strasse = adkNod("Strasse").InnerText
            PLZ = adkNod("PLZ").InnerText
            Ort = adkNod("Ort").InnerText
            Bundesland = adkNod("Bundesland").InnerText
            Land = adkNod("Land").InnerText
            Website = adkNod("Website").InnerText
            ' Stored numbers go through NummerFiltern again; they are already digit strings, so
            ' they come back unchanged and a save and load cycle is stable.
            GeschäftlichTel = adkNod("GeschäftlichTel").InnerText
            MobilTel = adkNod("MobilTel").InnerText
            PrivatTel = adkNod("PrivatTel").InnerText
            VoIPnummer = adkNod("VoIPNummer").InnerText
            VoIPadresse = adkNod("VoIPAdresse").InnerText
            LokaleNebenstelle = adkNod("Lokalenebenstelle").InnerText
            Email = adkNod("eMail").InnerText
            Email2 = adkNod("alteMail").InnerText
            Fax = adkNod("Fax").InnerText
            Fax2 = adkNod("altFax").InnerText
            VoiceBox = adkNod("VoiceBox").InnerText
            SmsPager = adkNod("SmsPager").InnerText
            Zusatz = adkNod("Zusatz").InnerText
            Bild = adkNod("Bild").InnerText
            GC.Collect()
        End With

    End Sub
#End Region
#Region " 				Knoten "
    ''' <summary>
    ''' Builds an Adresskarte element with the ID as an attribute and one child per field; xmlDoc
    ''' only creates the nodes, and the returned element is not attached, so the caller must append
    ''' it. The child names must stay in step with the XML constructor, which looks them up by name.
    ''' </summary>
    Public Function ErstelleNod(ByVal xmlDoc As System.Xml.XmlDocument) As XmlNode
        Dim adkNod As XmlElement
        Dim Element As XmlElement
        adkNod = xmlDoc.CreateElement("Adresskarte")
        ' Reads the field directly, which holds the same value as the ID property.
        adkNod.SetAttribute("ID", _ID)
        Element = xmlDoc.CreateElement("Vorname")
        Element.InnerText = Vorname
        adkNod.AppendChild(Element)
        Element = xmlDoc.CreateElement("altVorname")
        Element.InnerText = Vorname2
        adkNod.AppendChild(Element)
        Element = xmlDoc.CreateElement("Nachname")
        Element.InnerText = Nachname
        adkNod.AppendChild(Element)
        Element = xmlDoc.CreateElement("Angezeigtername")
        Element.InnerText = Angezeigtername
        adkNod.AppendChild(Element)
        Element = xmlDoc.CreateElement("Anrede")
        Element.InnerText = Anrede
        adkNod.AppendChild(Element)
        Element = xmlDoc.CreateElement("Titel")
        Element.InnerText = Titel
        adkNod.AppendChild(Element)
        Element = xmlDoc.CreateElement("Geburtsdatum")
        Element.InnerText = Geburtsdatum
        adkNod.AppendChild(Element)
        Element = xmlDoc.CreateElement("Firma")
        Element.InnerText = Firma
        adkNod.AppendChild(Element)
        Element = xmlDoc.CreateElement("Strasse")
        Element.InnerText = Strasse
        adkNod.AppendChild(Element)
        Element = xmlDoc.CreateElement("PLZ")
        Element.InnerText = PLZ
        adkNod.AppendChild(Element)
        Element = xmlDoc.CreateElement("Ort")
        Element.InnerText = Ort
        adkNod.AppendChild(Element)
        Element = xmlDoc.CreateElement("Bundesland")
        Element.InnerText = Bundesland
        adkNod.AppendChild(Element)
        Element = xmlDoc.CreateElement("Land")
        Element.InnerText = Land
        adkNod.AppendChild(Element)
        Element = xmlDoc.CreateElement("Website")
        Element.InnerText = Website
        adkNod.AppendChild(Element)
        Element = xmlDoc.CreateElement("GeschäftlichTel")
        Element.InnerText = GeschäftlichTel
        adkNod.AppendChild(Element)
        Element = xmlDoc.CreateElement("MobilTel")
        Element.InnerText = MobilTel
        adkNod.AppendChild(Element)
        Element = xmlDoc.CreateElement("PrivatTel")
        Element.InnerText = PrivatTel
        adkNod.AppendChild(Element)
        Element = xmlDoc.CreateElement("VoIPNummer")
        Element.InnerText = VoIPnummer
        adkNod.AppendChild(Element)
        Element = xmlDoc.CreateElement("VoIPAdresse")
        Element.InnerText = VoIPadresse
        adkNod.AppendChild(Element)
        Element = xmlDoc.CreateElement("Lokalenebenstelle")
        Element.InnerText = LokaleNebenstelle
        adkNod.AppendChild(Element)
        Element = xmlDoc.CreateElement("eMail")
        Element.InnerText = Email
        adkNod.AppendChild(Element)
        Element = xmlDoc.CreateElement("alteMail")
        Element.InnerText = Email2
        adkNod.AppendChild(Element)
        Element = xmlDoc.CreateElement("Fax")
        Element.InnerText = Fax
        adkNod.AppendChild(Element)
        Element = xmlDoc.CreateElement("altFax")
        Element.InnerText = Fax2
        adkNod.AppendChild(Element)
        Element = xmlDoc.CreateElement("VoiceBox")
        Element.InnerText = VoiceBox
        adkNod.AppendChild(Element)
        Element = xmlDoc.CreateElement("SmsPager")
        Element.InnerText = SmsPager
        adkNod.AppendChild(Element)
        Element = xmlDoc.CreateElement("Zusatz")
        Element.InnerText = Zusatz
        adkNod.AppendChild(Element)
        Element = xmlDoc.CreateElement("Bild")
        Element.InnerText = Bild
        adkNod.AppendChild(Element)
        Return adkNod
    End Function
    ''' <summary>
    ''' Same layout as the overload above, with two extra children: Pos and RufendeNr, which carries
    ''' the Nummer passed in; the XML constructor reads neither of them back.
    ''' </summary>
    Public Function ErstelleNod(ByVal xmlDoc As System.Xml.XmlDocument, ByVal Nummer As String) As XmlNode
        Dim adkNod As XmlElement
        Dim Element As XmlElement
        adkNod = xmlDoc.CreateElement("Adresskarte")
        adkNod.SetAttribute("ID", _ID)
        Element = xmlDoc.CreateElement("Vorname")
        Element.InnerText = Vorname
        adkNod.AppendChild(Element)
        Element = xmlDoc.CreateElement("altVorname")
        Element.InnerText = Vorname2
        adkNod.AppendChild(Element)
        Element = xmlDoc.CreateElement("Nachname")
        Element.InnerText = Nachname
        adkNod.AppendChild(Element)
        Element = xmlDoc.CreateElement("Angezeigtername")
        Element.InnerText = Angezeigtername
        adkNod.AppendChild(Element)
        Element = xmlDoc.CreateElement("Anrede")
        Element.InnerText = Anrede
        adkNod.AppendChild(Element)
        Element = xmlDoc.CreateElement("Titel")
        Element.InnerText = Titel
        adkNod.AppendChild(Element)
        Element = xmlDoc.CreateElement("Geburtsdatum")
        Element.InnerText = Geburtsdatum
        adkNod.AppendChild(Element)
        Element = xmlDoc.CreateElement("Firma")
        Element.InnerText = Firma
        adkNod.AppendChild(Element)
        Element = xmlDoc.CreateElement("Strasse")
        Element.InnerText = Strasse
        adkNod.AppendChild(Element)
        Element = xmlDoc.CreateElement("PLZ")
        Element.InnerText = PLZ
        adkNod.AppendChild(Element)
        Element = xmlDoc.CreateElement("Ort")
        Element.InnerText = Ort
        adkNod.AppendChild(Element)
        Element = xmlDoc.CreateElement("Bundesland")
        Element.InnerText = Bundesland
        adkNod.AppendChild(Element)
        Element = xmlDoc.CreateElement("Land")
        Element.InnerText = Land
        adkNod.AppendChild(Element)
        Element = xmlDoc.CreateElement("Website")
        Element.InnerText = Website
        adkNod.AppendChild(Element)
        Element = xmlDoc.CreateElement("GeschäftlichTel")
        Element.InnerText = GeschäftlichTel
        adkNod.AppendChild(Element)
        Element = xmlDoc.CreateElement("MobilTel")
        Element.InnerText = MobilTel
        adkNod.AppendChild(Element)
        Element = xmlDoc.CreateElement("PrivatTel")
        Element.InnerText = PrivatTel
        adkNod.AppendChild(Element)
        Element = xmlDoc.CreateElement("VoIPNummer")
        Element.InnerText = VoIPnummer
        adkNod.AppendChild(Element)
        Element = xmlDoc.CreateElement("VoIPAdresse")
        Element.InnerText = VoIPadresse
        adkNod.AppendChild(Element)
        Element = xmlDoc.CreateElement("Lokalenebenstelle")
        Element.InnerText = LokaleNebenstelle
        adkNod.AppendChild(Element)
        Element = xmlDoc.CreateElement("eMail")
        Element.InnerText = Email
        adkNod.AppendChild(Element)
        Element = xmlDoc.CreateElement("alteMail")
        Element.InnerText = Email2
        adkNod.AppendChild(Element)
        Element = xmlDoc.CreateElement("Fax")
        Element.InnerText = Fax
        adkNod.AppendChild(Element)
        Element = xmlDoc.CreateElement("altFax")
        Element.InnerText = Fax2
        adkNod.AppendChild(Element)
        Element = xmlDoc.CreateElement("VoiceBox")
        Element.InnerText = VoiceBox
        adkNod.AppendChild(Element)
        Element = xmlDoc.CreateElement("SmsPager")
        Element.InnerText = SmsPager
        adkNod.AppendChild(Element)
        Element = xmlDoc.CreateElement("Zusatz")
        Element.InnerText = Zusatz
        adkNod.AppendChild(Element)
        Element = xmlDoc.CreateElement("Bild")
        Element.InnerText = Bild
        adkNod.AppendChild(Element)
        Element = xmlDoc.CreateElement("Pos")
        Element.InnerText = Pos
        adkNod.AppendChild(Element)
        Element = xmlDoc.CreateElement("RufendeNr")
        Element.InnerText = Nummer
        adkNod.AppendChild(Element)
        Return adkNod
    End Function
#End Region
#Region "                  Suchen "

    ''' <summary>
    ''' Scores the card against Nummer and stores the best score in _SuchKat, overwriting any
    ''' earlier result. Nummer is used as given, while the stored numbers are digit strings, so a
    ''' caller gets the best matches by filtering it first, for example with NummerFiltern.
    ''' </summary>
    Public Function sucheNummer(ByVal Nummer As String) As Boolean
        Debug.Print("suche nummer adresskarte")
        ' Reset first so a failed search does not leave an earlier score behind.
        _SuchKat = 0
        Dim kat1, kat2, kat3 As Integer
        ' Only the business, private and mobile numbers are scored; fax, extension and VoIP
        ' numbers never make a card match.
        kat1 = PrüfeTelefonnummer(GeschäftlichTel, Nummer)
        kat2 = PrüfeTelefonnummer(PrivatTel, Nummer)
        kat3 = PrüfeTelefonnummer(MobilTel, Nummer)

        ' Picks the smallest of the three scores. For example kat1 = 20, kat2 = 100 and kat3 = 1:
        ' kat1 < kat2, kat1 is not below kat3, and kat3 < kat2, so the result is 1.
        If kat1 < kat2 Then
            If kat1 < kat3 Then
                _SuchKat = kat1
            ElseIf kat3 < kat2 Then
                _SuchKat = kat3
            Else
                _SuchKat = kat2
            End If
        Else
            If kat2 < kat3 Then
                _SuchKat = kat2
            Else
                _SuchKat = kat3
            End If
        End If
        ' False only when the best score is 100, which means no match.
        If Not _SuchKat = 100 Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Returns where the shorter string sits inside the longer one, or -1 if it does not occur:
    ''' "123" against "0123" gives 1. With equal lengths it gives 0 only for identical strings, and
    ''' -1 otherwise.
    ''' </summary>
    Private Function CheckNummern(ByVal Nummer1 As String, ByVal Nummer2 As String) As Integer
        If Nummer1.Length < Nummer2.Length Then
            Return Nummer2.IndexOf(Nummer1)
        Else
            Return Nummer1.IndexOf(Nummer2)
        End If
    End Function
    ''' <summary>
    ''' Scores two numbers from 1, identical, up to 100, no match; PrefixTreffer, contained numbers
    ''' and numbers that match after trimming their last digits get graded scores in between.
    ''' </summary>
    Private Function PrüfeTelefonnummer(ByVal nummer1 As String, ByVal nummer2 As String) As Integer

        Try
            ' VB treats Nothing as "" here, so a missing number on either side scores 100 rather
            ' than throwing; Or evaluates both tests.
            If nummer1 = "" Or nummer2 = "" Then
                Return 100
            End If
            ' One number is a prefix of the other, and the score counts the digits the shorter one
            ' lacks, plus 1. For example, stored "030123" and incoming "0301234567" give
            ' 10 - 6 + 1 = 5, either way round, and identical numbers give 1. A prefix is the
            ' smaller string, so the string comparison tells which number is shorter.
            If CheckNummern(nummer1, nummer2) = 0 Then
                If nummer1 < nummer2 Then
                    Return nummer2.Length - nummer1.Length + 1
                Else
                    Return nummer1.Length - nummer2.Length + 1
                End If
            ElseIf CheckNummern(nummer1, nummer2) > 0 Then
                ' One number appears inside the other but not at the start. This counts the digits
                ' of the longer one after the shorter, plus 1, either way round. For example,
                ' "301234" inside "03012345" gives 8 - 1 - 6 + 1 = 2.
                Return Math.Abs(nummer1.Length - nummer2.Length) - CheckNummern(nummer1, nummer2) + 1
            Else
                ' Neither number contains the other, so up to three trailing digits are cut from
                ' one side and then the other: a containment after cutting one digit scores 20,
                ' two digits 30, three digits 40. For example stored "0301234567" against
                ' "0301234568" matches at position 0 once the last digit is cut, giving 20.
                If CheckNummern(nummer1, nummer2.Remove(nummer2.Length - 1, 1)) >= 0 Then
                    Return 20
                ElseIf CheckNummern(nummer1.Remove(nummer1.Length - 1, 1), nummer2) >= 0 Then
                    Return 20
                ElseIf CheckNummern(nummer1, nummer2.Remove(nummer2.Length - 2, 2)) >= 0 Then
                    Return 30
                ElseIf CheckNummern(nummer1.Remove(nummer1.Length - 2, 2), nummer2) >= 0 Then
                    Return 30
                ElseIf CheckNummern(nummer1, nummer2.Remove(nummer2.Length - 3, 3)) >= 0 Then
                    Return 40
                ElseIf CheckNummern(nummer1.Remove(nummer1.Length - 3, 3), nummer2) >= 0 Then
                    Return 40
                Else
                    Return 100

                End If
            End If
        Catch exp As Exception
            ' Remove throws when a number has fewer digits than are being cut, and such cases land
            ' here and score 100. A one-digit number that is not contained in the other trims to
            ' an empty string, which IndexOf finds at 0, so it scores 20 instead.
            Return 100

        End Try
    End Function
#End Region
End Class
End Namespace
