Imports System.Runtime.InteropServices

''' <summary>
''' Test helper: runs the built program as a user runs it, in a folder of its own with its own
''' .config beside it and a copy of the sample David server, and closes it through its window.
''' </summary>
Public Class Programm
    Implements IDisposable
    ''' <summary>
    ''' Fenster finds the main window by this exact title.
    ''' </summary>
    Public Const Titel As String = "Call-ID Pure Server 1.8"
    ' The test's output folder, which also holds the built program.
    Private Shared ReadOnly Bin As String = Path.GetDirectoryName(New Uri(GetType(Programm).Assembly.CodeBase).LocalPath)

    ''' <summary>
    ''' Each instance gets its own folders, so copies never clash.
    ''' </summary>
    Public ReadOnly Ordner As String = Neu("programm")
    Public ReadOnly DavidRoot As String = Beispielserver()
    ''' <summary>
    ''' The running program picks up call files from this folder. ProgrammTests writes files here
    ''' and waits for them to vanish.
    ''' </summary>
    Public ReadOnly Tapi As String = Path.Combine(DavidRoot, "Clients/Windows/Tapi")
    ''' <summary>
    ''' Opened in the constructor. Tests set values on it, and Starten saves them before the program
    ''' reads the file.
    ''' </summary>
    Public ReadOnly Config As Call_ID_Pure_Server.configmanager
    Private _Prozess As Process

    Public Sub New()
        ' File.Copy throws if any of these is missing from the output folder, so the program and
        ' its libraries must be built first.
        For Each Datei As String In New String() {"CallIDPureServer.exe", "CallIDPureServer.exe.config", "Stubs.dll", "System.Resources.Extensions.dll", "System.Memory.dll", "System.Buffers.dll", "System.Numerics.Vectors.dll", "System.Runtime.CompilerServices.Unsafe.dll"}
            File.Copy(Path.Combine(Bin, Datei), Path.Combine(Ordner, Datei))
        Next
        Config = New Call_ID_Pure_Server.configmanager(Path.Combine(Ordner, "CallIDPureServer.exe.config"))
        Config.Open()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If _Prozess IsNot Nothing AndAlso Not _Prozess.HasExited Then _Prozess.Kill()
    End Sub

    Public Shared Function Neu(ByVal Name As String) As String
        ' The "N" format gives 32 hex digits with no hyphens, so each call makes a new folder.
        ' Nothing here deletes these folders.
        Return Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Name & "-" & Guid.NewGuid.ToString("N"))).FullName
    End Function

    ''' <summary>A fresh copy of the sample server folder in stubs/.</summary>
    Public Shared Function Beispielserver() As String
        Dim Quelle As String = Bin
        ' Walks up from the output folder. If no parent holds stubs/DavidServer, GetDirectoryName
        ' ends in Nothing at the root, and Path.Combine then throws ArgumentNullException.
        Do Until Directory.Exists(Path.Combine(Quelle, "stubs/DavidServer"))
            Quelle = Path.GetDirectoryName(Quelle)
        Loop
        Quelle = Path.Combine(Quelle, "stubs/DavidServer")
        Dim Ziel As String = Neu("david")
        ' Folders are made before files so each File.Copy finds its target folder. Substring keeps
        ' the relative part with its leading separator, which Ziel is prefixed to.
        For Each Unterordner As String In Directory.GetDirectories(Quelle, "*", SearchOption.AllDirectories)
            Directory.CreateDirectory(Ziel & Unterordner.Substring(Quelle.Length))
        Next
        For Each Datei As String In Directory.GetFiles(Quelle, "*", SearchOption.AllDirectories)
            File.Copy(Datei, Ziel & Datei.Substring(Quelle.Length))
        Next
        Return Ziel
    End Function

    Public Sub Starten()
        Config.Save()
        Dim Start As New ProcessStartInfo("mono", """" & Path.Combine(Ordner, "CallIDPureServer.exe") & """")
        ' EnvironmentVariables are only passed on when UseShellExecute is False.
        Start.UseShellExecute = False
        Start.WorkingDirectory = Ordner
        Start.EnvironmentVariables("DAVID_ROOT") = DavidRoot
        ' This makes Mono resolve paths without regard to case and accept backslashes.
        Start.EnvironmentVariables("MONO_IOMAP") = "all"
        _Prozess = Process.Start(Start)
        Assert.True(Warten(Function() Fenster(Titel) <> IntPtr.Zero, 30), "Das Fenster erscheint nicht.")
    End Sub

    ''' <summary>
    ''' The condition is checked before the first sleep, so one that already holds returns at once.
    ''' The wait can overrun Sekunden by up to one 100 ms sleep.
    ''' </summary>
    Public Shared Function Warten(ByVal Bedingung As Func(Of Boolean), ByVal Sekunden As Integer) As Boolean
        Dim Ende As Date = Now.AddSeconds(Sekunden)
        Do Until Bedingung()
            If Now > Ende Then Return False
            Threading.Thread.Sleep(100)
        Loop
        Return True
    End Function

    ''' <summary>Closes the window as its close box does: the X server's WM_DELETE_WINDOW.</summary>
    Public Sub Schließen()
        ' 33 is the X ClientMessage type. The words after the window are message_type
        ' (WM_PROTOCOLS), format 32 and data.l[0] (WM_DELETE_WINDOW).
        Senden(Fenster(Titel), 33, XInternAtom(_Display, "WM_PROTOCOLS", False).ToInt64, 32, XInternAtom(_Display, "WM_DELETE_WINDOW", False).ToInt64)
        If Not _Prozess.WaitForExit(20000) Then _Prozess.Kill()
        ' A kill after the 20 s wait fails this assertion, because the exit code is then not 0.
        Assert.True(_Prozess.HasExited AndAlso _Prozess.ExitCode = 0, "Das Programm endet nicht von selbst.")
    End Sub

    ''' <summary>Clicks the control whose text is Name, once it is on the screen.</summary>
    Public Sub Klicken(ByVal Name As String)
        Assert.True(Warten(Function() Fenster(Name) <> IntPtr.Zero, 15), Name & " erscheint nicht.")
        Dim Knopf As IntPtr = Fenster(Name)
        ' A control's client area is the child window of the one that carries its text.
        Dim Innen As IntPtr() = Kinder(Knopf)
        If Innen.Length > 0 Then Knopf = Innen(0)
        Dim Root As Long = XDefaultRootWindow(_Display).ToInt64
        ' On 64-bit, two 32-bit fields share each word. 5|5<<32 puts the click at x=5, y=5 inside
        ' the control, and 1<<32 gives state 0 and button 1. On release, state 256 is Button1Mask.
        Senden(Knopf, 4, Root, 0, 0, 5L Or (5L << 32), 0, 1L << 32, 1) 'ButtonPress
        Senden(Knopf, 5, Root, 0, 0, 5L Or (5L << 32), 0, 256L Or (1L << 32), 1) 'ButtonRelease
    End Sub

    ''' <summary>Sends an X event to a window: its type, then the words that follow the window.</summary>
    Private Sub Senden(ByVal Ziel As IntPtr, ByVal Art As Long, ByVal ParamArray Felder As Long())
        ' 24 longs make the full size of an XEvent on 64-bit. Slot 1 is the serial, left 0.
        Dim Ereignis(23) As Long
        Ereignis(0) = Art
        ' send_event is set to True, as for any event sent by XSendEvent.
        Ereignis(2) = 1
        Ereignis(3) = _Display.ToInt64
        Ereignis(4) = Ziel.ToInt64
        Felder.CopyTo(Ereignis, 5)
        ' With an empty event mask, the X server delivers the event to the client that created the
        ' target window, which is the program.
        XSendEvent(_Display, Ziel, False, IntPtr.Zero, Ereignis)
        ' Flushes at once, since no later Xlib call may push the request out.
        XFlush(_Display)
    End Sub

    Public Function Fenster(ByVal Name As String) As IntPtr
        ' Depth-first over the whole window tree. It returns the first window whose name is
        ' exactly Name, or IntPtr.Zero.
        Return Suche(XDefaultRootWindow(_Display), Name)
    End Function

    Private Function Suche(ByVal Oben As IntPtr, ByVal Gesucht As String) As IntPtr
        For Each Kind As IntPtr In Kinder(Oben)
            Dim Name As IntPtr
            ' XFetchName gives 0 for a window without a name. A returned name is copied into a
            ' managed string and then freed.
            If XFetchName(_Display, Kind, Name) <> 0 Then
                Dim Text As String = Marshal.PtrToStringAnsi(Name)
                XFree(Name)
                If Text = Gesucht Then Return Kind
            End If
            ' Children are searched whether or not the parent's name matched.
            Dim Gefunden As IntPtr = Suche(Kind, Gesucht)
            If Gefunden <> IntPtr.Zero Then Return Gefunden
        Next
        Return IntPtr.Zero
    End Function

    Private Function Kinder(ByVal Oben As IntPtr) As IntPtr()
        Dim Root, Parent, Liste As IntPtr
        Dim Anzahl As Integer
        ' If the window vanished, the ignored X error leaves Anzahl at 0, and Ergebnis(-1) becomes
        ' an empty array.
        XQueryTree(_Display, Oben, Root, Parent, Liste, Anzahl)
        Dim Ergebnis(Anzahl - 1) As IntPtr
        For i As Integer = 0 To Anzahl - 1
            Ergebnis(i) = Marshal.ReadIntPtr(Liste, i * IntPtr.Size)
        Next
        If Liste <> IntPtr.Zero Then XFree(Liste)
        Return Ergebnis
    End Function

    ''' <summary>
    ''' One display connection for the whole process. IntPtr.Zero makes Xlib use the DISPLAY
    ''' variable.
    ''' </summary>
    Private Shared _Display As IntPtr = XOpenDisplay(IntPtr.Zero)
    ' A window may vanish while it is searched; X errors are ignored instead of ending the process.
    Private Delegate Function XFehler(ByVal Display As IntPtr, ByVal Fehler As IntPtr) As Integer
    ''' <summary>
    ''' Holding the delegate in a Shared field keeps it from being collected while X still calls it.
    ''' It must be declared above the field that installs it, because Shared initializers run in
    ''' order.
    ''' </summary>
    Private Shared _Fehler As XFehler = Function(Display, Fehler) 0
    Private Shared _AlterFehler As IntPtr = XSetErrorHandler(_Fehler)
    Private Declare Function XSetErrorHandler Lib "libX11.so.6" (ByVal Behandlung As XFehler) As IntPtr
    Private Declare Function XOpenDisplay Lib "libX11.so.6" (ByVal Name As IntPtr) As IntPtr
    Private Declare Function XFlush Lib "libX11.so.6" (ByVal Display As IntPtr) As Integer
    Private Declare Function XDefaultRootWindow Lib "libX11.so.6" (ByVal Display As IntPtr) As IntPtr
    Private Declare Function XQueryTree Lib "libX11.so.6" (ByVal Display As IntPtr, ByVal Fenster As IntPtr, ByRef Root As IntPtr, ByRef Parent As IntPtr, ByRef Kinder As IntPtr, ByRef Anzahl As Integer) As Integer
    Private Declare Function XFetchName Lib "libX11.so.6" (ByVal Display As IntPtr, ByVal Fenster As IntPtr, ByRef Name As IntPtr) As Integer
    Private Declare Function XFree Lib "libX11.so.6" (ByVal Daten As IntPtr) As Integer
    Private Declare Function XInternAtom Lib "libX11.so.6" (ByVal Display As IntPtr, ByVal Name As String, ByVal NurVorhandene As Boolean) As IntPtr
    Private Declare Function XSendEvent Lib "libX11.so.6" (ByVal Display As IntPtr, ByVal Fenster As IntPtr, ByVal Weitergeben As Boolean, ByVal Maske As IntPtr, ByVal Ereignis As Long()) As Integer
End Class
