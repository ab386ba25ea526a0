<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Form1's jobs and its dialogs, with the program started as a user starts it.
''' </summary>
Public Class ProgrammTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit makes a new instance per test, so each test runs its own program copy, folder and
    ''' server.
    ''' </summary>
    Private ReadOnly P As New Programm

    Public Sub Dispose() Implements IDisposable.Dispose
        P.Dispose()
    End Sub

    <Fact>
    Public Sub AnrufWirdGelesenGekürztUndEinmalGeloggt()
        Dim Log As String = Path.Combine(P.Ordner, "verlauf.log")
        ' With these settings, 49301234567 loses its first two digits to become 301234567, then
        ' gets "0" added to become 0301234567, as the log line checked below shows.
        P.Config.SetValue("ZEntfernen", "2")
        P.Config.SetValue("ZHinzufügen", "True")
        P.Config.SetValue("Zeichen", "0")
        P.Config.SetValue("log", Log)
        P.Starten()
        ' The MSN is the part of the name before "~". Both files carry the same call, yet the log
        ' must hold only one line for it.
        For Each Name As String In New String() {"21~a", "21~b"}
            File.WriteAllText(Path.Combine(P.Tapi, Name), "49301234567" & vbCrLf)
            Assert.True(Programm.Warten(Function() Not File.Exists(Path.Combine(P.Tapi, Name)), 15), Name & " bleibt liegen.")
        Next
        ' A number shorter than the digits to cut loses them all.
        File.WriteAllText(Path.Combine(P.Tapi, "23~a"), "5")
        Assert.True(Programm.Warten(Function() Not File.Exists(Path.Combine(P.Tapi, "23~a")), 15), "23~a bleibt liegen.")
        ' The program is closed first so its log is complete before it is read.
        P.Schließen()
        Dim Zeilen As String() = File.ReadAllLines(Log)
        Assert.Single(Zeilen, Function(z) z.EndsWith(" Anruf von 0301234567 für MSN 21"))
        Assert.Contains(Zeilen, Function(z) z.EndsWith(" Anruf von 0 für MSN 23"))
    End Sub

    <Fact>
    Public Sub AnrufdateiDieNichtGelöschtWerdenKann()
        Dim Log As String = Path.Combine(P.Ordner, "verlauf.log")
        Dim Datei As String = Path.Combine(P.Tapi, "26~a")
        P.Config.SetValue("log", Log)
        File.WriteAllText(Datei, "0401234")
        ' chattr +i makes the file immutable, so the program cannot delete it. This needs root
        ' rights. Finally removes the flag so the file can be deleted again.
        Process.Start("chattr", "+i """ & Datei & """").WaitForExit()
        Try
            P.Starten()
            ' The file never vanishes, so there is nothing to wait for. The program is simply
            ' given time to try.
            Threading.Thread.Sleep(7000)
            P.Schließen()
        Finally
            Process.Start("chattr", "-i """ & Datei & """").WaitForExit()
        End Try
        Dim Zeilen As String() = File.ReadAllLines(Log)
        Assert.Contains(Zeilen, Function(z) z.Contains("26~a"))
        ' The failed delete is logged by file name, and no call is logged for it.
        Assert.DoesNotContain(Zeilen, Function(z) z.Contains(" Anruf von "))
    End Sub

    <Fact>
    Public Sub AdressbuchlisteWirdGespeichertUndGelesenHistoryBleibt()
        Dim Log As String = Path.Combine(P.Ordner, "verlauf.log")
        Dim Liste As String = Path.Combine(P.Ordner, "Adressbücher.xml")
        P.Config.SetValue("log", Log)
        ' The list is written by hand. Opening the dialog and pressing Speichern must write it
        ' back unchanged.
        File.WriteAllText(Liste, "<Adressbücher><Adressbuch Pfad=""" & Path.Combine(P.DavidRoot, "archive/Kunden") & """ /></Adressbücher>")
        P.Starten()
        P.Klicken("Adressbuch")
        P.Klicken("Speichern")
        Threading.Thread.Sleep(9000)
        P.Schließen()
        ' The second start reads the saved list. The log line checked below counts its three
        ' addresses in one book.
        P.Starten()
        File.WriteAllText(Path.Combine(P.Tapi, "22~a"), "0401234")
        Assert.True(Programm.Warten(Function() Not File.Exists(Path.Combine(P.Tapi, "22~a")), 15))
        P.Schließen()

        Assert.Contains("Pfad=""" & Path.Combine(P.DavidRoot, "archive/Kunden") & """", File.ReadAllText(Liste))
        Dim Zeilen As String() = File.ReadAllLines(Log)
        Assert.Contains(Zeilen, Function(z) z.EndsWith(" Es wurden 3 Adressen aus 1 Adressbücher eingelesen"))
        Assert.Contains(Zeilen, Function(z) z.EndsWith(" Anruf von 0401234 für MSN 22"))
    End Sub

    <Fact>
    Public Sub EinstellungenWerdenVerschlüsseltGespeichert()
        ' frmSettings decrypts this and encrypts it again on save. The stored text must then
        ' differ, yet still decrypt to the same user.
        Dim User As String = P.Config.verschlüsseln("anna")
        P.Config.SetValue("User", User)
        P.Config.SetValue("Pw", P.Config.verschlüsseln("geheim"))
        P.Config.SetValue("ZEntfernen", "3")
        P.Starten()
        P.Klicken("Einstellungen")
        P.Klicken("Speichern")
        ' The dialog is closed once its title window is gone.
        Assert.True(Programm.Warten(Function() P.Fenster("Einstellungen für Call-ID Server") = IntPtr.Zero, 10))
        P.Schließen()

        ' Read again to see what the program saved.
        P.Config.Open()
        Assert.Equal("3", P.Config.GetValue("ZEntfernen"))
        Assert.NotEqual(User, P.Config.GetValue("User"))
        Assert.Equal("anna", P.Config.entschlüsseln(P.Config.GetValue("User")))
        Assert.Equal("geheim", P.Config.entschlüsseln(P.Config.GetValue("Pw")))
    End Sub

End Class
