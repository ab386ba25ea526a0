' Watches a folder for extension-less call files, each holding a caller number on its first line,
' and looks each new number up in a set of address books. Form1_Load takes a named mutex, loads
' the config, derives the watched folder from the DvApi32 global archive path, checks the licence,
' restores the history log, and then starts both the reload thread and the polling timer. The
' thread periodically rebuilds AdressbuchListe, which sucheNummer reads on the UI thread. The
' timer normalises each number, deletes its file, filters repeats through TelefonNummernListe and
' passes new calls to sucheNummer.
Imports System
Imports System.IO
Imports System.Threading
Imports OES = Call_ID_Pure_Server.Xmlerweiterung
Imports DvApi32

Public Class Form1

    ''' <summary>
    ''' The reload thread replaces this list as a whole with a fully built copy, so sucheNummer sees
    ''' either the old set of books or the new one.
    ''' </summary>
    Private AdressbuchListe As New ArrayList
    ''' <summary>
    ''' Started at load and by the start and address-book buttons. Aborted by the stop and
    ''' address-book buttons and on closing.
    ''' </summary>
    Dim Adressenaktuallisieren As Thread

    Dim config As configmanager

    ''' <summary>
    ''' Only number and MSN pairs that IsNeueNummer reports as new are looked up and written to the
    ''' history.
    ''' </summary>
    Private TelefonNummernListe As New TelfonNrHistoryListe

    ''' <summary>
    ''' Once a licence-file write has failed, later failures on each tick are not logged again. Only
    ''' Form1_Load sets it back to False.
    ''' </summary>
    Dim Fehler As Boolean

    ' Held for the program's whole run, so that the named mutex stays taken.
    Dim Mutex As System.Threading.Mutex

    <STAThread()> Public Shared Sub Main()
        Application.Run(Form1)
    End Sub

    Sub New()
        MyBase.New()
        Application.EnableVisualStyles()
        Application.DoEvents()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Disables itself while it works and re-enables at the end, even after a file was skipped. An
    ''' interval of 5000 ms is lowered to 500 ms here, so only the first poll waits the longer time.
    ''' </summary>
    Private Sub tDatencheck_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tDatencheck.Tick
        Dim durchlauf As Integer

        config.Open()

        If Me.tDatencheck.Interval = 5000 Then
            tDatencheck.Interval = 500
        End If
        tDatencheck.Enabled = False                                             'Timer zum auslesen der Dateien

        'Datei Pfad auslesen
        Dim Files() As String = System.IO.Directory.GetFiles(tbTapiPfad.Text, "*.")
        For durchlauf = 0 To Files.Length - 1
            Dim Reader As New StreamReader(Files(durchlauf))

            Dim Rufnummer As String                                                 'Nummer die gewählt wird
            Dim Dateiname As String
            Dim MSN() As String

            ' An empty file gives Nothing, which VB treats as equal to "". Normalising is then
            ' skipped, and the call is logged as "ohne Nummer".
            Rufnummer = Reader.ReadLine
            Reader.Close()

            If Not (Rufnummer = "") Then
                ' Example: ZEntfernen 1, ZHinzufügen True, Zeichen "0" turns "4930123" into
                ' "930123" and then "0930123". A number shorter than ZEntfernen is cut to "".
                Rufnummer = Rufnummer.Remove(0, Math.Min(CInt(config.GetValue("ZEntfernen")), Rufnummer.Length))  'Rufnummer ab der 0 Stelle die Anzahl der Zeichen in den Settings entfernen
                If CBool(config.GetValue("ZHinzufügen")) Then                        'wenn Zeichen hinzugefügt werden sollen
                    Rufnummer = config.GetValue("Zeichen") & Rufnummer
                End If
            End If

            ' Only a deleted file's call is handled, so the next tick cannot read the same call again.
            ' A file that can't be deleted gets a log line and is tried again on the next tick.
            Do
                Try
                    System.IO.File.Delete(Files(durchlauf))
                Catch ex As Exception
                    lbHistory.Items.Insert(0, Now() & " " & ex.Message)
                    Continue For
                End Try
            Loop While (System.IO.File.Exists(Files(durchlauf)))

            ' The MSN is the file name up to the first "~". For example, "...\Tapi\4711~a" gives
            ' "4711". A name without "~" is used whole.
            MSN = Files(durchlauf).Split("\"c, "/"c)
            Dateiname = MSN(MSN.Length - 1)
            MSN = Dateiname.Split("~")

            If TelefonNummernListe.IsNeueNummer(Rufnummer, MSN(0)) Then
                sucheNummer(Rufnummer, MSN(0))
                If Not Rufnummer = "" Then
                    lbHistory.Items.Insert(0, Now() & " Anruf von " & Rufnummer & " für MSN " & MSN(0))
                Else
                    lbHistory.Items.Insert(0, Now() & " Anruf von ""ohne Nummer"" für MSN " & MSN(0))
                End If
            End If
        Next
        ' Polling resumes only after every file found on this tick has been handled.
        tDatencheck.Enabled = True
    End Sub

    Private Sub Form1_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Fehler = False
        Dim MutexIstErzeugt As Boolean

        Try

            ' Lets the reload thread read lDavidRoot.Text without WinForms raising a cross-thread
            ' exception.
            Control.CheckForIllegalCrossThreadCalls = False

            ' MutexIstErzeugt is False when another process already holds this name, so a second
            ' copy shows the message and closes.
            Mutex = New System.Threading.Mutex(False, "{FB2CCDE1-042D-4E60-A387-D3D66BA54977}", MutexIstErzeugt)

            If Not MutexIstErzeugt Then
                MsgBox("Anwendung ist bereits gestartet")
                Close()
            End If


            Dim PfadString As String = String.Empty
            Dim Path As String = Application.ExecutablePath & ".config"
            config = New configmanager(Path)

            ' Logs on with the locations dialog and takes the parent of the global archive's
            ' folder as the root. The watched path becomes root\Clients\Windows\Tapi\. Any failure
            ' here ends in the message box, and tbTapiPfad keeps its designer value.
            Dim David As DvApi32.DavidAPI = CreateObject("DVOBJAPILib.DvISEAPI")
            Dim Account As DvApi32.Account
            David.LoginOptions = DvLoginOptions.dvOptionsShowLocationsDialog
            Account = David.Logon
            Dim DavidUser As DvApi32.User = Account.User
            Dim Archive As DvApi32.Archive
            Archive = Account.GetSpecialArchive(DvArchiveTypes.dvArchiveTypeGlobal)
            PfadString = My.Computer.FileSystem.GetParentPath(Archive.FullPath)
            tbTapiPfad.Text = String.Format("{0}\Clients\Windows\Tapi\", PfadString)
            lDavidRoot.Text = PfadString
            Account.Logoff()

        Catch ex As Exception
            MsgBox("Diese Funktion wird von Ihren Computer nicht unterstützt wenn kein Infocenter installiert ist." & vbNewLine & ex.ToString, MsgBoxStyle.Critical, "Fehlermeldung")
        End Try

        Try
            ' A missing or unreadable key file leaves an empty key, which is then checked like any
            ' other.
            Dim LizenzDateistream As New StreamReader(tbTapiPfad.Text & "Call-ID Pure\Call-ID Pure.data")
            TextBox1.Text = LizenzDateistream.ReadLine
            LizenzDateistream.Close()
        Catch ex As Exception
            TextBox1.Text = ""
        End Try

        ' lUser holds the checkLizenz result, where "0" marks an invalid key. The same text also
        ' serves as the upper limit for the numbered folders and is passed to sucheNummerAL.
        lUser.Text = Lizenz.checkLizenz(TextBox1.Text)
        If lUser.Text = 0 Then
            Me.ErrorProvider1.SetError(lUser, "Lizenz ist ungültig oder ihre Demoversion ist abgelaufen.")
        Else
            Me.ErrorProvider1.SetError(lUser, "")
        End If

        'Unnötige Ordner Löschen die übrig sind
        Dim Pfadteile() As String
        Try
            ' Numbered subfolders above the licensed count are deleted. With lUser "3", the
            ' folders "1", "2" and "5" leave only "5" removed. A non-numeric folder name makes
            ' CInt throw, which silently ends the whole cleanup.
            For Each Ordner As String In System.IO.Directory.GetDirectories(tbTapiPfad.Text & "Call-ID Pure\")
                Pfadteile = Ordner.Split("\"c, "/"c)
                If CInt(Pfadteile(Pfadteile.Length - 1)) > CInt(lUser.Text) Then
                    System.IO.Directory.Delete(Ordner, True)
                End If
            Next
        Catch ex As Exception

        End Try

        config.Open()

        ' Lines are loaded in file order. New entries are always inserted at index 0, so the list
        ' stays newest-first and is saved in that order on closing.
        If Not (config.GetValue("log") = "") Then
            Dim Reader As StreamReader
            Try
                Reader = New StreamReader(config.GetValue("log"))
                While Reader.Peek > -1
                    lbHistory.Items.Add(Reader.ReadLine())
                End While
            Catch ex As Exception
                lbHistory.Items.Insert(0, Now() & "Fehler beim einlesen der Log-Datei, es wird eine neue Log-Datei erstellt.")
            Finally
                If Reader Is Nothing Then
                Else
                    Reader.Close()
                End If
            End Try
        End If

        ' With "mini" set, the form starts invisible and off the taskbar. A double click on the
        ' tray icon brings it back.
        If CBool(config.GetValue("mini")) Then
            Me.Opacity = 0
            Me.ShowInTaskbar = False
        End If

        Adressenaktuallisieren = New Thread(AddressOf Adressaktualisieren)
        Adressenaktuallisieren.Start()

        tDatencheck.Enabled = True                                              'Timer zum auslesen der Dateien

        ' A UNC root such as "\\srv\share" splits into "", "", "srv", so element 2 is the server
        ' name. A drive path like "C:\..." starts with "C:" and counts as local.
        Dim david_root() As String = lDavidRoot.Text.Split("\")
        If david_root(0) = "" Then
            NicePanel1.FooterText = "David-Server: " & david_root(2)
        Else
            NicePanel1.FooterText = "David-Server: Lokal"
        End If

    End Sub

    Private Sub XpButton1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles XpButton1.Click

        ' Only hides the window, and the tray icon restores it. Timer and thread keep running.
        Me.Visible = False
    End Sub

    Private Sub niICO_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles niICO.DoubleClick
        Me.Visible = True
        Me.Opacity = 1
        Me.ShowInTaskbar = True
        Me.WindowState = FormWindowState.Normal
    End Sub

    ''' <summary>
    ''' Waits 5 seconds, then loads every book listed in Adressbücher.xml, using the stored root and
    ''' the decrypted user and password. A book that cannot be read fully is logged and kept. The
    ''' "interval" setting is in hours, so 0.5 sleeps 30 minutes between reloads. A value of 0 ends
    ''' the loop, and with it the thread, after one load.
    ''' </summary>
    Public Sub Adressaktualisieren()
        Thread.Sleep(5000)
        Do While True
            ' This thread hands its log lines to the UI thread, which owns lbHistory.
            lbHistory.BeginInvoke(New Action(Of Integer, Object)(AddressOf lbHistory.Items.Insert), 0, Now() & " ----- Adressdaten werden aktualisiert -----")
            Dim Manager As OES.Adressbuchmanager
            Dim AdressbuchAnzahl As Long
            Dim Pfadliste As New ArrayList
            Dim AdressBuchListeInArbeit As New ArrayList

            Manager = New OES.Adressbuchmanager(Application.StartupPath & "\Adressbücher.xml", "Adressbücher", True)
            OES.Adressbuchmanager.Öffnen()

            Pfadliste = OES.Adressbuchmanager.GetNodeList("Adressbuch", "Pfad")

            For i As Integer = 0 To Pfadliste.Count - 1
                AdressBuchListeInArbeit.Add(New Tobit.Adressbuch(CStr(Pfadliste(i))))
                ' The working list starts empty on each pass, so index i is the book just added.
                If AdressBuchListeInArbeit(i).AdressenAuslesen(lDavidRoot.Text, config.entschlüsseln(config.GetValue("User")), config.entschlüsseln(config.GetValue("Pw"))) = False Then
                    lbHistory.BeginInvoke(New Action(Of Integer, Object)(AddressOf lbHistory.Items.Insert), 0, Now() & " ----- Adressbuch Nummer " & i & " konnte nicht komplett ausgelesen werden -----")
                End If
                GC.Collect()
            Next

            ' The finished list is published in one assignment. This is the only place the thread
            ' writes AdressbuchListe.
            AdressbuchListe = AdressBuchListeInArbeit.Clone
            AdressBuchListeInArbeit.Clear()
            System.GC.Collect()
            AdressbuchAnzahl = 0
            For i As Integer = 0 To AdressbuchListe.Count - 1
                ' The total address count written to the history is the sum of AdressKarten.count
                ' over all books.
                AdressbuchAnzahl = AdressbuchAnzahl + AdressbuchListe(i).AdressKarten.count
            Next

            lbHistory.BeginInvoke(New Action(Of Integer, Object)(AddressOf lbHistory.Items.Insert), 0, Now() & " Es wurden " & AdressbuchAnzahl & " Adressen aus " & AdressbuchListe.Count & " Adressbücher eingelesen")

            config.Open()
            If Not (config.GetValue("interval") = 0D) Then
                Thread.Sleep(TimeSpan.FromHours(config.GetValue("interval")))
            Else
                Exit Do
            End If
        Loop
    End Sub

    ''' <summary>
    ''' Stops the reload thread, then overwrites the configured log file with every history line.
    ''' Writer stays Nothing if the file could not be opened.
    ''' </summary>
    Private Sub Form1_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing

        Dim Writer As StreamWriter

        Adressenaktuallisieren.Abort()
        config.Open()



        If Not (config.GetValue("log") = "") Then
            Try
                Writer = New StreamWriter(config.GetValue("log"), False)
                For i As Integer = 0 To lbHistory.Items.Count - 1
                    Writer.WriteLine(lbHistory.Items(i))
                Next
            Catch ex As Exception
                MsgBox("Fehler beim Speichern der History.", MsgBoxStyle.Information, "Info")
            Finally
                If Writer Is Nothing Then
                Else
                    Writer.Close()
                End If
            End Try
        End If


    End Sub

    ''' <summary>
    ''' The reload thread is stopped while the address-book dialog is open. A fresh one then starts,
    ''' so the edited list is loaded after the usual 5-second wait.
    ''' </summary>
    Private Sub btnAdressbuch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAdressbuch.Click
        Dim frm As New frmAdressbuch
        Adressenaktuallisieren.Abort()
        frm.ShowDialog()
        Adressenaktuallisieren = New Thread(AddressOf Adressaktualisieren)
        Adressenaktuallisieren.Start()

    End Sub

    ''' <summary>
    ''' Stop and start disable each other's button, so only one of them is usable at a time.
    ''' </summary>
    Private Sub btnDienstStop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDienstStop.Click
        tDatencheck.Enabled = False
        Adressenaktuallisieren.Abort()

        lbHistory.Items.Insert(0, Now() & " ----- Server wurde gestoppt -----")
        Me.btnDienstStart.Enabled = True
        Me.btnDienstStop.Enabled = False

    End Sub

    Private Sub btnDienstStart_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDienstStart.Click
        tDatencheck.Enabled = True
        Adressenaktuallisieren = New Thread(AddressOf Adressaktualisieren)
        lbHistory.Items.Insert(0, Now() & " ----- Server wurde gestartet -----")
        Adressenaktuallisieren.Start()
        Me.btnDienstStart.Enabled = False
        Me.btnDienstStop.Enabled = True

    End Sub

    ''' <summary>
    ''' Asks each loaded book in list order, and the first one whose sucheNummerAL returns True ends
    ''' the search. If none matches, an empty Adressbuch is called with the last argument True. The
    ''' output folder is created first, which does nothing if it already exists.
    ''' </summary>
    Public Sub sucheNummer(ByVal Nummer As String, ByVal Nebenstelle As String)
        Dim AdressbuchZähler As Integer
        Dim LeeresAdressbuch As Tobit.Adressbuch

        System.IO.Directory.CreateDirectory(tbTapiPfad.Text & "Call-ID Pure")

        For AdressbuchZähler = 0 To AdressbuchListe.Count - 1
            If AdressbuchListe(AdressbuchZähler).sucheNummerAL(Nummer, Nebenstelle, tbTapiPfad.Text & "Call-ID Pure", lUser.Text, False) Then
                GC.Collect()
                Exit Sub
            End If

        Next
        LeeresAdressbuch = New Tobit.Adressbuch
        LeeresAdressbuch.sucheNummerAL(Nummer, Nebenstelle, tbTapiPfad.Text & "Call-ID Pure", CInt(lUser.Text), True)

    End Sub

    ''' <summary>
    ''' Rewrites the key file on every tick. Success turns polling on, and any failure turns polling
    ''' off, so calls are not read while the folder can't be written. The folder cleanup then
    ''' repeats with the same limit as at load.
    ''' </summary>
    Private Sub tLizenzchecker_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tLizenzchecker.Tick
        Try
            If System.IO.Directory.Exists(tbTapiPfad.Text & "Call-ID Pure") = False Then
                System.IO.Directory.CreateDirectory(tbTapiPfad.Text & "Call-ID Pure")
            End If

            Dim LizenzDateistream As New StreamWriter(tbTapiPfad.Text & "Call-ID Pure\Call-ID Pure.data", False)
            LizenzDateistream.WriteLine(TextBox1.Text)
            LizenzDateistream.Close()
            Me.tDatencheck.Enabled = True

        Catch ex As Exception
            tDatencheck.Enabled = False
            If Fehler = False Then
                lbHistory.Items.Insert(0, Now() & " " & ex.Message)
                Fehler = True
            End If
        End Try

        'Unnötige Ordner Löschen die übrig sind
        Dim Pfadteile() As String
        Try
            For Each Ordner As String In System.IO.Directory.GetDirectories(tbTapiPfad.Text & "Call-ID Pure\")
                Pfadteile = Ordner.Split("\"c, "/"c)
                If CInt(Pfadteile(Pfadteile.Length - 1)) > CInt(lUser.Text) Then
                    System.IO.Directory.Delete(Ordner, True)
                End If
            Next
        Catch ex As Exception

        End Try


    End Sub

    Private Sub btnSettings_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSettings.Click
        Dim frm As New frmSettings

        frm.ShowDialog()
    End Sub

    Private Sub btnÜbernehmen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnÜbernehmen.Click
        ' Lets a key typed into TextBox1 take effect without a restart, using the same check as at
        ' load.
        lUser.Text = Lizenz.checkLizenz(TextBox1.Text)
        If lUser.Text = 0 Then
            Me.ErrorProvider1.SetError(lUser, "Lizenz ist ungültig oder ihre Demoversion ist abgelaufen.")
        Else
            Me.ErrorProvider1.SetError(lUser, "")
        End If
    End Sub

    Private Sub btnHistorydel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnHistorydel.Click
        Me.lbHistory.Items.Clear()
    End Sub

    ''' <summary>
    ''' Writes the history to the chosen file, but only when a log path is set in the config.
    ''' </summary>
    Private Sub btnHistorySave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnHistorySave.Click
        Dim Writer As StreamWriter

        If Me.SaveFileDialog1.ShowDialog = DialogResult.OK And Not Me.SaveFileDialog1.FileName = "" Then
            config.Open()

            If Not (config.GetValue("log") = "") Then
                Try
                    Writer = New StreamWriter(Me.SaveFileDialog1.FileName, False)
                    For i As Integer = 0 To lbHistory.Items.Count - 1
                        Writer.WriteLine(lbHistory.Items(i))
                    Next
                Catch ex As Exception
                    MsgBox(ex.Message)
                Finally
                    If Writer Is Nothing Then
                    Else
                        Writer.Close()
                    End If
                End Try
            End If
        End If
    End Sub

    Private Sub btnEnde_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEnde.Click
        Me.Close()
    End Sub

    Private Sub NicePanel1_Minimizing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles NicePanel1.Minimizing
        ' Minimising hides the form the same way as the "mini" setting. The tray icon restores it.
        Me.Visible = False
        Me.Opacity = 0
    End Sub

    Private Sub Panel1_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Panel1.Paint

    End Sub

    Private Sub Panel1_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Panel1.DoubleClick
        ' A double click on the panel shows or hides the box that holds the watched path.
        tbTapiPfad.Visible = Not Me.tbTapiPfad.Visible
    End Sub

    Private Sub NicePanel1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NicePanel1.Click

    End Sub
End Class
