' Stand-in for the David server and its COM API (DvApi32, DVOBJAPILib). The server is not rebuilt:
' the environment variable DAVID_ROOT names its folder on this machine. The global archive is the
' folder "archive" in it; an archive is a folder whose address book holds one entry per XML file,
' in name order. An entry file holds its fields by number (the hex numbers of the field enum, e.g.
' <Feld Nr="E0008008">Anna</Feld> for the first name) and its attachments by path
' (<Anhang Pfad="..." />). Sign-in is not rebuilt: Logon takes any user and password.

Namespace DvApi32

    Public Enum DvLoginOptions
        dvOptionsShowLocationsDialog
        DvLoginForceAsyncDuplicate
        DvLoginOptionNoGUI
    End Enum

    Public Enum DvArchiveTypes
        dvArchiveTypeGlobal
    End Enum

    Public Interface DavidAPI
        Property LoginOptions() As DvLoginOptions
        Function Logon(Optional ByVal Server As String = "", Optional ByVal UserName As String = "", Optional ByVal Password As String = "", Optional ByVal Reserved1 As String = "", Optional ByVal Reserved2 As String = "", Optional ByVal Options As String = "") As Account
    End Interface

    Public Class Account
        Private _Root As String

        Public ReadOnly User As New User

        Friend Sub New(ByVal Root As String)
            _Root = Root
        End Sub

        Public Function GetSpecialArchive(ByVal ArchiveType As DvArchiveTypes) As Archive
            Return GetArchive(Path.Combine(_Root, "archive"))
        End Function

        Public Function GetArchive(ByVal ArchivePath As String) As Archive
            If Not Directory.Exists(ArchivePath) Then Throw New DirectoryNotFoundException("Archiv nicht gefunden: " & ArchivePath)
            Return New Archive(ArchivePath)
        End Function

        ''' <summary>
        ''' Logoff does nothing in this stub, since Logon opens no session here. The real API ends
        ''' the signed-in session.
        ''' </summary>
        Public Sub Logoff()
        End Sub
    End Class

    Public Class User
    End Class

    Public Class Archive
        Private _Entries As String()

        Public ReadOnly FullPath As String

        Friend Sub New(ByVal ArchivePath As String)
            FullPath = ArchivePath.TrimEnd("\"c, "/"c)
            _Entries = Directory.GetFiles(FullPath, "*.xml")
            Array.Sort(_Entries, StringComparer.Ordinal)
        End Sub

        Public ReadOnly Property DisplayName() As String
            Get
                Return FullPath.Split("\"c, "/"c).Last
            End Get
        End Property

        Public ReadOnly Property AddressBook() As AddressBook
            Get
                Return New AddressBook(Me, _Entries.Length)
            End Get
        End Property

        Public Function GetArchiveEntryByID(ByVal ID As Integer) As MessageItem2
            Return New MessageItem2(_Entries(ID))
        End Function
    End Class

    Public Class AddressBook
        Public ReadOnly Archive As Archive
        Public ReadOnly Count As Integer

        Friend Sub New(ByVal Owner As Archive, ByVal Entries As Integer)
            Archive = Owner
            Count = Entries
        End Sub

        Public Function Item(ByVal Index As Integer) As Address
            If Index < 0 Or Index >= Count Then Throw New ArgumentOutOfRangeException("Index")
            Return New Address
        End Function
    End Class

    Public Class Address
    End Class

    Public Class AddressCategories
    End Class

    Public Class MessageItem2
        Public ReadOnly Fields As New Fields
        Public ReadOnly Attachments As New Attachments

        Friend Sub New(ByVal EntryFile As String)
            Dim Doc As New Xml.XmlDocument
            Doc.Load(EntryFile)
            For Each Feld As Xml.XmlElement In Doc.GetElementsByTagName("Feld")
                Fields.Values(Feld.GetAttribute("Nr").ToUpper) = Feld.InnerText
            Next
            For Each Anhang As Xml.XmlElement In Doc.GetElementsByTagName("Anhang")
                Attachments.Items.Add(New Attachment(Anhang.GetAttribute("Pfad")))
            Next
        End Sub
    End Class

    Public Class Fields
        Friend Values As New Dictionary(Of String, String)

        Default Public ReadOnly Property Item(ByVal ID As Integer) As Field
            Get
                Dim Value As String = ""
                Values.TryGetValue(Hex(ID), Value)
                Return New Field(Value)
            End Get
        End Property
    End Class

    Public Class Field
        Public ReadOnly Value As String

        Friend Sub New(ByVal FieldValue As String)
            Value = FieldValue
        End Sub
    End Class

    Public Class Attachments
        Friend Items As New List(Of Attachment)

        Public ReadOnly Property Count() As Integer
            Get
                Return Items.Count
            End Get
        End Property

        Public Function Item(ByVal Index As Integer) As Attachment
            Return Items(Index)
        End Function
    End Class

    Public Class Attachment
        Public ReadOnly _Path As String

        Friend Sub New(ByVal AttachmentPath As String)
            _Path = AttachmentPath
        End Sub

        Public ReadOnly Property FileType() As String
            Get
                Return Path.GetExtension(_Path.Replace("\", "/")).TrimStart("."c).ToUpper
            End Get
        End Property
    End Class

End Namespace

Namespace DVOBJAPILib

    ''' <summary>
    ''' What CreateObject("DVOBJAPILib.DvISEAPI") makes. Logon throws when DAVID_ROOT is unset or
    ''' its folder is missing, as the real API does without a server.
    ''' </summary>
    <Runtime.InteropServices.ProgId("DVOBJAPILib.DvISEAPI")>
    Public Class DvISEAPI
        Implements DvApi32.DavidAPI

        Public Property LoginOptions() As DvApi32.DvLoginOptions Implements DvApi32.DavidAPI.LoginOptions

        Public Function Logon(Optional ByVal Server As String = "", Optional ByVal UserName As String = "", Optional ByVal Password As String = "", Optional ByVal Reserved1 As String = "", Optional ByVal Reserved2 As String = "", Optional ByVal Options As String = "") As DvApi32.Account Implements DvApi32.DavidAPI.Logon
            Dim Root As String = Environment.GetEnvironmentVariable("DAVID_ROOT")
            If String.IsNullOrEmpty(Root) OrElse Not Directory.Exists(Root) Then Throw New InvalidOperationException("Kein David-Server erreichbar (DAVID_ROOT ist nicht gesetzt oder der Ordner fehlt).")
            Return New DvApi32.Account(Root)
        End Function
    End Class

End Namespace
