Imports System
Imports System.Collections.Specialized
Imports System.Xml
Imports System.Text
Imports System.Security.Cryptography
Imports System.IO

' #####################################################################################
' Dieser Manager dient der Verwaltung von .NET App/Web-Config XML Konfigurationsdateien.
' #####################################################################################
' <history>
'   Erstellt: 17.08.2006
'   Geändert: 14.10.2008
' </history>
Public Class configmanager

  ''' <summary>
  ''' These fields belong to the instance, so several config files can be open at once.
  ''' </summary>
  Private _configFile As String
  Private _xmlDoc As XmlDocument
  Private _appNode As XmlNode

#Region ".NET App/Web-Config Konstruktor"
  ' ##################################################

  ''' <summary>
  ''' Konstruktor damit wird die Config-Instanz configmanager(Konfigdatei) "geladen".
  ''' </summary>
  ''' <param name="cfgfile">Der komplette Pfad zur (Web-/App.)Config-File</param>
  ''' <example>Als Beispiel kann hier sowohl die app-, als auch web.config
  ''' mit vollständigem Pfad dienen.
  ''' <code>
  ''' Dim oConfigManager As New configmanager("c:\MeineConfig.exe.config")
  ''' Dim oConfigManager As New configmanager(Application.StartupPath & "\MeineConfig.exe.config")
  ''' </code></example>
  Public Sub New(ByVal cfgfile As String)
    If Not System.IO.File.Exists(cfgfile) Then
      Throw New IO.FileNotFoundException
    End If
    _configFile = cfgfile
  End Sub

#End Region

#Region ".NET App/Web-Config File öffnen, Speichern"
  ' ##################################################

  ''' <summary>
  ''' <para>Mit dieser Prozedur wird die .NET App/Web-Config geöffnet.
  ''' Das muss natürlich vor irgendweinen weiteren Kofiguration erfolgen!</para>
  ''' </summary>
  ''' <remarks>Hier ist keine Fehlerbehandlung vorhanden. Dies wird anderenorts geprüft und
  ''' geregelt!</remarks>
  ''' <returns>True bei erfolgreichem Bestehen der Steuerfunktionen.
  ''' (Festgestellter <b>&lt;appSettings /&gt;</b>-Knoten)</returns>
  Public Function Open() As Boolean
    'XmlDocument Instanziieren und .NET App/Web-Config laden.
    _xmlDoc = New XmlDocument()
    _xmlDoc.XmlResolver = Nothing
    _xmlDoc.Load(_configFile)
    'appSettings-Knoten lokalisieren und dem globalen XmlNode _appNode zuordnen!
    _appNode = _xmlDoc.SelectSingleNode("configuration/appSettings")

    'Wenn kein appSettings-Knoten gefunden wurde, dann bedeutet dies
    'dass es in der .NET App/Web-Config keine 'appsettings' gibt.
    'Die Key-Funktionen (Set/GetValue) sind dann nicht verwendbar.

    'Wird ein 'appSettings'-Knoten gefunden, ist 
    'die Arbeit mit der configmanager-Instanz uneingeschränkt möglich!
    If _appNode Is Nothing Then
      ' False means the root is not configuration or it has no appSettings child. _appNode is
      ' then Nothing, and ListKeys, KeyExists, GetValue and SetValue throw a
      ' NullReferenceException.
      Return False
    Else
      Return True
    End If
  End Function

  ''' <summary>
  ''' <para>Mit dieser Prozedur wird die .NET App/Web-Config gespeichert
  ''' nachdem Key-Einstellungs- und Leseaktionen abgeschlossen sind.</para>
  ''' </summary>
  ''' <example>Save-<see cref="configmanager"/></example>
  ''' <remarks>Hier ist keine Fehlerbehandlung vorhanden. Dies wird anderenorts geprüft und
  ''' geregelt!</remarks>
  Public Sub Save()
    'Speichern der .NET App/Web-Config auf alle Fälle - egal ob effektive 
    'Änderungen vollzogen wurden.. (Set/GetValue)
    _xmlDoc.Save(_configFile)
  End Sub

#End Region

#Region ".NET App/Web-Config Key-Inhalte Set/Frag entgegen.."
  ' ##################################################

  ''' <summary>
  ''' Mittels dieser Funktion lassen sich alle vorhandenen
  ''' Key-Namen in einem String-Array auflisten wenn appSettings-Knoten vorhanden sind.
  ''' </summary>
  Public Function ListKeys() As String()

    Dim keyList As New StringCollection
    Dim result() As String

    ' An empty appSettings returns Nothing, not an empty array. If children exist but none is
    ' add, the result is a zero-length array instead.
    If Not _appNode.HasChildNodes Then
      'Keine weiteren Nodes mehr vorhanden!
      'Also Return mit Nothing-Wert
      Return Nothing
    Else
      For Each node As XmlNode In _appNode.ChildNodes
        ' Only add elements count; comments, remove and clear are skipped, so a key dropped by a
        ' remove element is still listed. Each add must have a key attribute or the access
        ' throws.
        If node.Name = "add" Then
          'Die Nodenamen sind vorhanden und können der StringList
          'hinzugefügt werden.
          keyList.Add(node.Attributes("key").Value)
        End If
      Next

      'Key-Listenaufgliederung
      ReDim result(keyList.Count - 1)
      ' Example: three add elements give ReDim result(2), an array of three keys in file order.
      keyList.CopyTo(result, 0)

      Return result

    End If
  End Function

  ''' <summary>
  ''' Überprüft, ob 'Key-Name' vorhanden ist.
  ''' </summary>
  ''' <param name="keyname">Key-Name homonym der appSettings Key-Eigenschaft entsprechend!</param>
  ''' <example>Verwendung finden solche Key-Frage in Werten-Lesevorgängen!</example>
  ''' <remarks>Achtung: Ein Hinzufügen eines Keys sollte nach einer Druchsuche erleidigt werden.</remarks>
  ''' 
  Public Function KeyExists(ByVal keyname As String) As Boolean
    'Schleife durch alle vorhandenen Nodes in der .NET App/Web-Config
    If Not _appNode.HasChildNodes Then
      'Keine weiteren Nodes mehr vorhanden!
      'Also Return mit Fehlerwert
      Return False
    Else
      For Each node As XmlNode In _appNode.ChildNodes
        If node.Name = "add" Then
          ' The key is compared with the = operator, so Option Compare decides whether case
          ' matters.
          If node.Attributes("key").Value = keyname Then
            Return True
          End If
        End If
      Next
        Return False
      End If
  End Function


  ''' <summary>
  '''  <para>Mit dieser Prozedur wird der Wert von Key "keyname" gelesen.</para>
  ''' </summary>
  ''' <param name="keyname">Key-Name homonym der appSettings Key-Eigenschaft entsprechend!</param>
  ''' <example>
  ''' 
  ''' <code>
  '''     '#################################################
  '''     Dim result As String = Nothing
  '''     result = oKonfigMan.GetValue("meinWert")
  '''     
  '''     If Not result Is Nothing Then
  '''     'Weiterverarbeiten...
  '''     msgbox(result)
  '''     End If
  '''     '#################################################
  '''</code>
  ''' </example>
  ''' <remarks>Hier ist keine Fehlerbehandlung vorhanden. Dies wird anderenorts geprüft und
  ''' geregelt! Bei erfolglosem Lese-Versuch wird 'Nothing' an das aufrufende
  ''' Umfeld zurückgegeben!
  ''' </remarks>
  Public Function GetValue(ByVal keyname As String) As String
    'Schleife durch alle vorhandenen Nodes in der .NET App/Web-Config
    If Not _appNode.HasChildNodes Then
      'Keine weiteren Nodes mehr vorhanden!
      'Also Return mit Nothing-Wert
      Return Nothing
    Else
      For Each node As XmlNode In _appNode.ChildNodes
        'Den add-Knoten mit dem gesuchten Key finden
        'und dessen Wert "value" zurückgeben.
        If node.Name = "add" Then
          If node.Attributes("key").Value = keyname Then
            ' If a key appears twice, the first add wins. It must have a value attribute, else
            ' the access throws.
            Return node.Attributes("value").Value
          End If
        End If
      Next
      Return Nothing
    End If
  End Function


  ''' <summary>
  ''' <para>Mit dieser Prozedur einen Key-name 'keyname' mit dem entsprechenden Wert 'val'
  ''' in die App-/Web-Config eintragen, resp. setzen / ändern..</para>
  ''' </summary>
  ''' <param name="keyname">Key-Name homonym der appSettings Key-Eigenschaft entsprechend!</param>
  ''' <param name="val">keyname-Wert homonym der appSettings Value-Eigenschaft entsprechend!</param>
  ''' <remarks>Hier ist keine Fehlerbehandlung vorhanden. Dies wird anderenorts geprüft und geregelt!
  ''' </remarks>
  Public Sub SetValue(ByVal keyname As String, ByVal val As String)

    If KeyExists(keyname) Then
      For Each node As XmlNode In _appNode.ChildNodes
        'Den add-Knoten mit dem gesuchten Key finden
        'und dessen Wert "value" setzen.
        If node.Name = "add" Then
          If node.Attributes("key").Value = keyname Then
            ' Every add with this key is updated, not only the first one GetValue would return.
            node.Attributes("value").Value = val
          End If
        End If
      Next
    Else
      ' Neuen Eintrag anlegen:
      ' <configuration>
      '    <appSettings>
      '       <add key="meinKey" value="wert" />
      '    </appSettings>
      ' </configuration>
      Dim key As XmlElement = _xmlDoc.CreateElement("add")
      key.SetAttribute("key", keyname)
      key.SetAttribute("value", val)

      ' The new entry goes to the end of appSettings and exists only in memory until Save.
      _appNode.AppendChild(key)
    End If

  End Sub

  Public Function verschlüsseln(ByVal msg As String) As String

    Dim result As String

    Try

      'Zuerst Rijndael Instanzierung betreiben usw.
      Dim RijndaelCSP As New RijndaelManaged
      Dim md5HashCSP As New MD5CryptoServiceProvider
      ' MD5 yields 16 bytes, so the key is 128 bits. entschlüsseln must derive it the same way,
      ' and changing the passphrase makes stored values unreadable.
      Dim keyHash As Byte() = md5HashCSP.ComputeHash(Encoding.UTF8.GetBytes("<ENCRYPTION_PASSPHRASE>"))
      'Der kryptografische Schlüssel wird aus dem Hash gebildet.
      md5HashCSP.Clear()

      'Schlüssel setzen und einen zufälligen IV erzeugen.
      RijndaelCSP.Key = keyHash
      ' A fresh random IV per call makes the same text encrypt differently each time.
      RijndaelCSP.GenerateIV()
      Dim ivByte As Byte() = RijndaelCSP.IV
      'Der IV wird den verschlüsselten Daten vorangestellt,
      'damit er beim Entschlüsseln wieder gelesen werden kann.
      Dim encryptedDatastream As New MemoryStream
      ' Output layout is the 16-byte IV followed by the ciphertext, then Base64. Example: "abc"
      ' is 3 bytes padded to 16, 32 bytes in all, 44 characters.
      encryptedDatastream.Write(ivByte, 0, ivByte.Length)
      'Daten verschlüsseln und in den Stream schreiben.
      Dim encryptor As ICryptoTransform = RijndaelCSP.CreateEncryptor
      Dim crpt As New CryptoStream(encryptedDatastream, encryptor, CryptoStreamMode.Write)
      Dim encrInitVector As Byte() = Encoding.UTF8.GetBytes(msg)
      crpt.Write(encrInitVector, 0, encrInitVector.Length)
      ' FlushFinalBlock writes the padded last block; calling ToArray before it would miss that
      ' block.
      crpt.FlushFinalBlock()
      Dim encryptedData As Byte() = encryptedDatastream.ToArray
      'Das Byte-Array wird als Base64-String zurückgegeben.
      result = Convert.ToBase64String(encryptedData)

      'Resourcen freigeben usw.. MUSS!
      crpt.Close()
      RijndaelCSP.Clear()

    Catch exp As Exception
      'Bei einem Fehler wird ein leerer String zurückgegeben.
      result = ""
    End Try

    ' Any exception yields "". A successful result is never empty, since even empty input gives
    ' one padding block and 44 characters.
    Return result

  End Function

  Public Function entschlüsseln(ByVal msg As String) As String

    Dim result As String

    Try
      Dim RijndaelCSP As New RijndaelManaged
      'Länge des IV in Bytes
      Dim rijndaelIV As Integer = 16

      'Den Schlüssel wie beim Verschlüsseln aus dem Hash bilden.
      Dim md5HashCSP As New MD5CryptoServiceProvider
      Dim keyHash As Byte() = md5HashCSP.ComputeHash(Encoding.UTF8.GetBytes("<ENCRYPTION_PASSPHRASE>"))
      md5HashCSP.Clear()

      ' Invalid Base64, a wrong key or altered data throw here or during Read, and the Catch
      ' turns that into "". A decrypted empty string also returns "", so the two cannot be told
      ' apart.
      Dim dataToDecrypt As Byte() = Convert.FromBase64String(msg)

      Dim encryptedStream As New MemoryStream(dataToDecrypt)

      'Den vorangestellten IV aus dem Stream lesen.
      Dim rijndaelIVBytes(15) As Byte
      ' Reading the 16 IV bytes also moves the stream past them, so the CryptoStream decrypts
      ' only the rest.
      encryptedStream.Read(rijndaelIVBytes, 0, rijndaelIV)
      RijndaelCSP.IV = rijndaelIVBytes
      RijndaelCSP.Key = keyHash

      'Die restlichen Daten entschlüsseln.
      Dim IR As New CryptoStream(encryptedStream, RijndaelCSP.CreateDecryptor, CryptoStreamMode.Read)

      'Puffer für die entschlüsselten Daten
      Dim decryptedData(CType(encryptedStream.Length - rijndaelIV, Integer)) As Byte

      ' The buffer is the ciphertext length plus one byte, because VB array bounds are upper
      ' indexes; padding only shortens the plaintext, so it fits. Only decryptedDataLength bytes
      ' are decoded.
      Dim decryptedDataLength As Integer = IR.Read(decryptedData, 0, decryptedData.Length)

      'Die entschlüsselten Bytes als String zurückgeben.
      result = Encoding.UTF8.GetString(decryptedData, 0, decryptedDataLength)

      'Resourcen freigeben
      IR.Close()
      RijndaelCSP.Clear()

    Catch exp As Exception
      'Bei einem Fehler wird ein leerer String zurückgegeben.
      result = ""
    End Try

    Return result


  End Function

#End Region


  ' ##################################################
End Class
