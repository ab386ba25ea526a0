Imports System.Windows.Forms
Imports System
Imports System.Xml


Namespace Xmlerweiterung


    ' #####################################################
    ' <comments>
    '   <remarks>
    '       Dieser Manager dient der Verwaltung von einfachen XML Adressbücher.
    ' ############################
    ' --------------------------------------------
    '    ------> Einfache XML Dateistruktur
    ' --------------------------------------------
    '        <?xml version="1.0" encoding="utf-8"?>
    '        <Adressbuch xmlns:xsi="http://www.w3.org/2001/XMLSchema-instance" xmlns:xsd="http://www.w3.org/2001/XMLSchema">
    '            <Eintrag>
    '                <Name>Beispiel</Name>
    '                <Vorwahl>+00</Vorwahl>
    '                <Nummer>00 000 00 00</Nummer>
    '            </Eintrag>
    '        </Adressbuch>
    ' ------------------------------------------- 
    ' </remarks>
    ' #####################################################
    ' </comments>
    '
    ' <summary>
    '       Adressbuchmanager
    ' </summary>
    ' <example>
    '       Dim adreBuchDatei As New Adressbuchmanager("c:\meinAdressbuch.xml", "Adressbuch", True)
    ' </example>
    ' <history>
    '   Geändert: 11.01.2008
    ' </history>
    Public Class Adressbuchmanager

        'Globale Instanz des XML Dokuments
        Private Shared _xmlFile As String
        ''' <summary>
        ''' These fields are Shared, so every instance and every Shared method use one path and one
        ''' document. Constructing another instance redirects all later calls to its file.
        ''' </summary>
        Private Shared _xmlDoc As System.Xml.XmlDocument
        Private Shared _appNode As System.Xml.XmlNode
        '-----------------------------------------------------

#Region " Konstrukturen "
        ''' <summary>
        ''' <example></example>
        ''' </summary>
        ''' <param name="xmlDatei">Der Pfad zur XML Datei. Z.B. c:\daten\Adressenbuch.xml</param>
        ''' <remarks></remarks>
        Public Sub New(ByVal xmlDatei As String)

            ' The constructor only checks and records the path; nothing is read until Öffnen is
            ' called.
            If Not IO.File.Exists(xmlDatei) Then
                Throw New IO.FileNotFoundException
            Else
                _xmlFile = xmlDatei
            End If

        End Sub
        ''' <summary>
        ''' <example></example>
        ''' </summary>
        ''' <param name="xmlDatei">Der Pfad zur XML Datei. Z.B. c:\daten\Adressenbuch.xml</param>
        ''' <param name="StammElement">Der Name des Stammelements Z.B. Adressbuch</param>
        ''' <param name="erstellen">Die Datei erstellen, wenn sie nicht vorhanden ist</param>
        ''' <remarks></remarks>
        Public Sub New(ByVal xmlDatei As String, ByVal StammElement As String, ByVal erstellen As Boolean)

            If Not IO.File.Exists(xmlDatei) Then
                If erstellen Then
                    _xmlFile = xmlDatei
                    ' The new file holds only an empty root element, and Öffnen must still run
                    ' before the document is used.
                    erstelleXmlDatei(_xmlFile, StammElement)
                Else

                    Throw New IO.FileNotFoundException

                End If
            End If

            _xmlFile = xmlDatei

        End Sub
#End Region

#Region " Öffentliche XML Manager Methoden "
        ''' <summary>
        ''' Überladene Sub zum auflisten der Werte einen .Attributes-Knotens in einer xml Datei 
        ''' </summary>
        ''' <param name="Knotenname">Knotenname z.B. Eintrag</param>
        ''' <param name="Attributname">Attributname z.B. Pfad</param>
        ''' <param name="orgListbox">Die Listbox, die die Werte aufnehmen soll</param>
        ''' <remarks></remarks>
        Public Shared Sub GetNodeList_into_Listbox(ByVal Knotenname As String, ByVal Attributname As String, ByVal orgListbox As ListBox)

            ' BeginUpdate and EndUpdate bracket the loop so the list box redraws once, not once
            ' per item.
            orgListbox.BeginUpdate()

            Dim knoten As XmlNode

            ' Öffnen must have run first, otherwise _xmlDoc is Nothing. GetElementsByTagName
            ' matches the tag at any depth, in document order.
            Dim nodes As XmlNodeList = _xmlDoc.GetElementsByTagName(Knotenname)
            For Each knoten In nodes

                ' Every matching element must carry the attribute; if one lacks it, the lookup returns
                ' Nothing and reading Value throws. Items are appended to whatever the list box
                ' already holds.
                orgListbox.Items.Add(knoten.Attributes(Attributname).Value.ToString)

            Next

            orgListbox.EndUpdate()

        End Sub
        ''' <summary>
        ''' Überladene Sub zum auflisten der Werte einen .Attributes-Knotens in einer xml Datei 
        ''' </summary>
        ''' <param name="Knotenname">Knotenname z.B. Eintrag</param>
        ''' <param name="Attributname">Attributname z.B. Pfad</param>
        ''' <param name="orgListbox">Die Listbox, die die Werte aufnehmen soll</param>
        ''' <param name="ListboxClear">Ob die Listbox vorher geleert werden soll</param>
        ''' <remarks></remarks>
        Public Shared Sub GetNodeList_into_Listbox(ByVal Knotenname As String, ByVal Attributname As String, ByVal orgListbox As ListBox, ByVal ListboxClear As Boolean)

            orgListbox.BeginUpdate()

            If ListboxClear Then
                orgListbox.Items.Clear()
            End If

            Dim knoten As XmlNode

            Dim nodes As XmlNodeList = _xmlDoc.GetElementsByTagName(Knotenname)
            For Each knoten In nodes
                orgListbox.Items.Add(knoten.Attributes(Attributname).Value.ToString)
            Next

            orgListbox.EndUpdate()

        End Sub
        ''' <summary>
        ''' Geladene XML Datei Öffnen
        ''' </summary>
        ''' <remarks></remarks>
        Public Shared Sub Öffnen()
            _xmlDoc = New Xml.XmlDocument
            ' Without a resolver, external DTDs and entities referenced by the file are not
            ' fetched while loading.
            _xmlDoc.XmlResolver = Nothing
            _xmlDoc.Load(_xmlFile)
        End Sub
        ''' <summary>
        ''' Alles löschen zu XML Datei
        ''' </summary>
        ''' <remarks></remarks>
        Public Shared Sub AllesLöschen()
            ' This empties the document in memory only; the file changes when Speichern runs.
            ' Before the first Öffnen there is no document and nothing to empty.
            If Not _xmlDoc Is Nothing Then _xmlDoc.RemoveAll()
        End Sub
        ''' <summary>
        ''' Speichern zu XML Datei
        ''' </summary>
        ''' <remarks></remarks>
        Public Shared Sub Speichern()
            _xmlDoc.Save(_xmlFile)
        End Sub
        ''' <summary>
        ''' Listet alle gewünschten .Attributes-Knoten in der XML Datei auf
        ''' </summary>
        ''' <param name="Knotenname">Knotenname z.B. Eintrag</param>
        ''' <param name="Attributname">Attributname z.B. Pfad</param>
        ''' <returns>Gibt ArrayList zurück</returns>
        ''' <remarks></remarks>
        Public Shared Function GetNodeList(ByVal Knotenname As String, ByVal Attributname As String) As ArrayList

            'Instanz der ArrayList deklarieren 
            Dim VollliEinträgeRückgabe As New ArrayList
            VollliEinträgeRückgabe.Clear()

            Dim knoten As XmlNode

            Dim nodes As XmlNodeList = _xmlDoc.GetElementsByTagName(Knotenname)

            For Each knoten In nodes
                VollliEinträgeRückgabe.Add(knoten.Attributes(Attributname).Value.ToString)
            Next

            GetNodeList = VollliEinträgeRückgabe

        End Function

        ''' <summary>
        ''' Rewrites the file with root Adressbücher and one Adressbuch element per list item,
        ''' holding the item text in the Pfad attribute. GetNodeList("Adressbuch", "Pfad") reads the
        ''' list back, and the previous file content is lost.
        ''' </summary>
        Public Shared Sub SpeicherAdressbücher(ByVal Listbox As ListBox)

            'Alles löschen
            AllesLöschen()


            'Adminitration erstellen
            erstelleXmlDatei(_xmlFile, "Adressbücher")

            'Geöffnet ist noch nichts.
            Öffnen()

            'Einträge erstellen
            For Each i In Listbox.Items

                ' This relies on Öffnen having reloaded the freshly written file. After
                ' AllesLöschen the document has no DocumentElement to append to.
                Dim ele_Pfad_Eintrag As XmlElement = _xmlDoc.CreateElement("Adressbuch")
                ele_Pfad_Eintrag.SetAttribute("Pfad", i)
                _xmlDoc.DocumentElement.AppendChild(ele_Pfad_Eintrag)

            Next

            Speichern()

        End Sub

#End Region

#Region " Öffentliche XML Manager Methoden (Privat) "
        ''' <summary>
        ''' Overwrites any existing file. Encoding.Unicode writes UTF-16 and
        ''' WriteStartDocument(True) adds standalone="yes", so created files declare utf-16, not the
        ''' utf-8 shown in the class remarks.
        ''' </summary>
        Private Shared Sub erstelleXmlDatei(ByVal Datei As String, ByVal StammElement As String)

            'XML Writer erstellen
            Dim myWriter As Xml.XmlTextWriter = New Xml.XmlTextWriter(Datei, Text.Encoding.Unicode)

            'XML Writer Werte schreiben
            'Kopfdaten erstellen
            myWriter.WriteStartDocument(True)

            'XML Datei Stammverzeichnis angeben
            myWriter.WriteStartElement(StammElement)

            'XML Datei Stammverzeichnis schließen
            myWriter.WriteEndElement()

            'XML Writer schließen
            'Tag und Element beenden
            myWriter.WriteEndDocument()
            'Buffer leeren und in die Datei schreiben
            myWriter.Flush()
            'Datei schließen
            myWriter.Close()

        End Sub

#End Region

    End Class


End Namespace
