''' <summary>
''' Reads and edits the appSettings section of an XML configuration file, whose add elements carry
''' key and value attributes. The constructor only checks that the file exists. Open must then load
''' the document and locate configuration/appSettings, because every other method uses that node.
''' Key matching ignores case, and edits stay in memory until Save writes the whole document back to
''' the same path.
''' </summary>
Public Class configmanager
    Dim _configFile As String
    Dim _xmlDoc As System.Xml.XmlDocument
    Dim _appNode As System.Xml.XmlNode

    Public Sub New(ByVal cfgfile As String)
        If System.IO.File.Exists(cfgfile) = False Then Throw New System.IO.FileNotFoundException
        _configFile = cfgfile
    End Sub
    Public Function Open() As Boolean
        _xmlDoc = New System.Xml.XmlDocument
        ' With no resolver, loading does not fetch external DTDs or entities.
        _xmlDoc.XmlResolver = Nothing
        _xmlDoc.Load(_configFile)
        _appNode = _xmlDoc.SelectSingleNode("configuration/appSettings")
        ' A file without configuration/appSettings gives False, and the key methods must not be
        ' called after that.
        If _appNode Is Nothing Then Return False
        Return True
    End Function
    Public Sub Save()
        _xmlDoc.Save(_configFile)
    End Sub
    Public Function ListKeys() As String()
        Dim keys As New System.Collections.Specialized.StringCollection
        ' A section with no children at all returns Nothing, while children that include no add
        ' elements give an empty array through Dim array(-1).
        If _appNode.HasChildNodes = False Then Return Nothing
        For Each child As System.Xml.XmlNode In _appNode.ChildNodes
            If child.Name = "add" Then
                ' Each add element must have a key attribute, or this line throws.
                keys.Add(child.Attributes("key").Value)
            End If
        Next
        Dim array(keys.Count - 1) As String
        keys.CopyTo(array, 0)
        Return array
    End Function

    Public Function KeyExists(ByVal keyname As String) As Boolean
        If _appNode.HasChildNodes = False Then Return False
        For Each child As System.Xml.XmlNode In _appNode.ChildNodes
            If child.Name = "add" AndAlso child.Attributes("key").Value.ToLower = keyname.ToLower Then Return True
        Next
        Return False
    End Function
    Public Function GetValue(ByVal keyname As String) As String
        If _appNode.HasChildNodes = False Then Return Nothing
        For Each child As System.Xml.XmlNode In _appNode.ChildNodes
            If child.Name = "add" AndAlso child.Attributes("key").Value.ToLower = keyname.ToLower Then Return child.Attributes("value").Value
        Next
        Return Nothing
    End Function
    Public Sub SetValue(ByVal keyname As String, ByVal val As String)
        ' The loop below does not stop at the first match, so every add element whose key matches
        ' in any case gets the new value.
        If KeyExists(keyname) = True Then 'already exists
            For Each child As System.Xml.XmlNode In _appNode.ChildNodes
                If child.Name = "add" AndAlso child.Attributes("key").Value.ToLower = keyname.ToLower Then child.Attributes("value").Value = val
            Next
        Else 'doesnt exist yet, so create it
            Dim child As System.Xml.XmlElement = _xmlDoc.CreateElement("add")
            child.SetAttribute("key", keyname)
            child.SetAttribute("value", val)
            _appNode.AppendChild(child)
        End If
    End Sub
End Class
