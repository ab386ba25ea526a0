' Wraps the Windows MCI string interface in winmm.dll to play audio and video through one device
' opened under the alias TempMCI. mciOpen shortens the path, picks the device type through
' mciGetType, sets millisecond time format and attaches video to a window. Every other method
' addresses that same alias, so one file is open at a time and mciClose must precede the next
' mciOpen. Most wrappers suppress errors and ignore the MCI return code.
Imports system.Runtime.InteropServices

Public Class Sound



#Region "API-Aufrufe"

    'API-Call zum Senden von Steuerzeichen
    Declare Function mciSendString Lib "winmm.dll" Alias "mciSendStringA" (ByVal lpstrCommand As String, ByVal lpstrReturnString As String, ByVal uReturnLength As Integer, ByVal hwndCallback As IntPtr) As Integer

    'API-Call zum Konvertieren, wichtig wegen langem Datei-Pfad
    Declare Function GetShortPathName Lib "kernel32" Alias "GetShortPathNameA" (ByVal lpszLongPath As String, ByVal lpszShortPath As String, ByVal cchBuffer As Integer) As Integer
#End Region

#Region "API-Wrappers für mciSendString()"

    ''' <summary>
    ''' hwnd_Output is the window that video is drawn into; with 0, no window command is sent.
    ''' </summary>
    Public Sub mciOpen(ByVal sFile As String, Optional ByVal hwnd_Output As Long = 0)
        On Error Resume Next

        Dim lRes As Long
        Dim sShortPathName As String
        Dim sCommand As String, sReturnString As String
        Dim bVideo As Boolean

        ' The API writes the short path into this 255-character buffer and ends it with Chr(0).
        sShortPathName = Space$(255)

        'Get short-filename
        lRes = GetShortPathName(sFile, sShortPathName, Len(sShortPathName))
        ' If no Chr(0) is found, Left fails, the statement is skipped and sFile stays as passed.
        sFile = Left(sShortPathName, InStr(sShortPathName, Chr(0)) - 1)

        Dim sDevType As String
        ' bVideo comes back ByRef and decides below whether a window is attached.
        sDevType = mciGetType(sFile, bVideo)

        'Open file
        ' The quotes keep spaces in the path from splitting the space-separated MCI command.
        sCommand = "open """ & sFile & """ type " & sDevType & " alias TempMCI"
        ' Commands that return no text pass a zero-length buffer, so this content is never read.
        sReturnString = 0
        lRes = mciSendString(sCommand, sReturnString, 0, 0)

        ' Millisecond format makes play from, status position and status length use the units that
        ' mciCurPos, mciGetLength and mciFormatTime expect.
        sCommand = "set TempMCI time format milliseconds"
        sReturnString = 0
        lRes = mciSendString(sCommand, sReturnString, 0, 0)

        If Not bVideo Or hwnd_Output = 0 Then Exit Sub

        sCommand = "window TempMCI handle " & hwnd_Output
        sReturnString = 0
        lRes = mciSendString(sCommand, sReturnString, 0, 0)

    End Sub

    'Play from position (milliseconds)
    Public Sub mciPlay(Optional ByVal nFromPos As Long = 0)
        ' mciPlay(30000) starts 30 seconds in; the default 0 restarts from the beginning, so
        ' mciResume is the way to continue after a pause.
        On Error Resume Next

        Dim sCommand As String, sReturnString As String
        Dim lRes As Long

        'Play
        sCommand = "play TempMCI from " & nFromPos
        sReturnString = 0
        lRes = mciSendString(sCommand, sReturnString, 0, 0)

        ' Resets the destination rectangle once playback has started; mciResume does the same.
        sCommand = "put TempMCI destination"
        sReturnString = 0
        lRes = mciSendString(sCommand, sReturnString, 0, 0)

    End Sub

    'Close current open file
    Public Sub mciClose()
        On Error Resume Next

        Dim sCommand As String, sReturnString As String
        Dim lRes As Long

        'Close
        sCommand = "close TempMCI"
        sReturnString = 0
        lRes = mciSendString(sCommand, sReturnString, 0, 0)

    End Sub

    'Stop playing
    Public Sub mciStop()
        On Error Resume Next

        Dim sCommand As String, sReturnString As String
        Dim lRes As Long

        'Stop
        sCommand = "stop TempMCI"
        sReturnString = 0
        lRes = mciSendString(sCommand, sReturnString, 0, 0)

    End Sub

    'Pause
    Public Sub mciPause()
        On Error Resume Next

        Dim sCommand As String, sReturnString As String
        Dim lRes As Long

        'Pause
        sCommand = "pause TempMCI"
        sReturnString = 0
        lRes = mciSendString(sCommand, sReturnString, 0, 0)

    End Sub

    'Resume
    Public Sub mciResume()
        On Error Resume Next

        Dim sCommand As String, sReturnString As String
        Dim lRes As Long

        'Resume
        sCommand = "resume TempMCI"
        sReturnString = 0
        lRes = mciSendString(sCommand, sReturnString, 0, 0)

        sCommand = "put TempMCI destination"
        sReturnString = 0
        lRes = mciSendString(sCommand, sReturnString, 0, 0)

    End Sub

    'Get current playback position (milliseconds)
    Public Function mciCurPos() As Long

        Dim sCommand As String, sReturnString As String
        Dim lRes As Long

        ' Status replies are text, so a 255-space buffer and its length are passed; Val reads the
        ' leading digits, turning "83500" followed by Chr(0) into 83500.
        sReturnString = Space$(255)
        On Error Resume Next
        sCommand = "status TempMCI position"
        lRes = mciSendString(sCommand, sReturnString, Len(sReturnString), 0)
        mciCurPos = Val(sReturnString)

    End Function

    'Get SoundLength (milliseconds)
    Public Function mciGetLength() As Long

        ' Same pattern as mciCurPos; passing the result to mciFormatTime gives the total as MM:SS.
        Dim sCommand As String, sReturnString As String
        Dim lRes As Long

        'Get SoundLength
        sReturnString = Space$(255)
        On Error Resume Next
        sCommand = "status TempMCI length"
        lRes = mciSendString(sCommand, sReturnString, Len(sReturnString), 0)

        mciGetLength = Val(sReturnString)

    End Function

    'Set playback speed (Range: 0...2000)
    Public Sub mciSetSpeed(Optional ByVal nSpeed As Long = 1000)
        On Error Resume Next

        Dim sCommand As String, sReturnString As String
        Dim lRes As Long

        ' Values outside 0 to 2000 are dropped without notice; 1000 is used when no argument is
        ' given.
        If nSpeed < 0 Or nSpeed > 2000 Then Exit Sub

        'Set speed
        sCommand = "set TempMCI speed " & nSpeed
        sReturnString = 0
        lRes = mciSendString(sCommand, sReturnString, 0, 0)

    End Sub


    ''' <summary>
    ''' Maps the text after the last dot to an MCI device type, ignoring case, and sets bVideo for
    ''' video extensions. A path with no dot skips the Select and leaves the result Nothing.
    ''' </summary>
    Function mciGetType(ByVal sFile As String, ByRef bVideo As Boolean) As String

        'Get file extension and SoundDevType
        Dim sExt As String
        bVideo = False

        If InStr(sFile, ".") > 0 Then
            ' For "C:\A\CLIP~1.MPG", the length is 15 and the last dot is at 12, so Right takes 3
            ' characters, "MPG", which gives MPEGVideo with bVideo True.
            sExt = Right(sFile, Len(sFile) - InStrRev(sFile, ".", Len(sFile)))
            Select Case LCase(sExt)
                Case "mid", "midi"
                    mciGetType = "Sequencer"
                Case "rmi"
                    mciGetType = "Sequencer"
                Case "wav"
                    mciGetType = "waveaudio"
                Case "cda"
                    mciGetType = "CDAudio"
                Case "aif", "aifc", "aiff", "au", "mp3", "snd"
                    mciGetType = "MPEGVideo"
                Case "wma"
                    mciGetType = "MPEGVideo2"
                Case "mpeg", "mpg", "m1v", "mp2", "mpa", "mpe"
                    mciGetType = "MPEGVideo"
                    bVideo = True
                Case "avi"
                    mciGetType = "AVIVideo"
                    bVideo = True
                Case "wmv"
                    mciGetType = "MPEGVideo2"
                    bVideo = True
                ' Any other extension falls back to MPEGAudio2 and shows a message box first.
                Case Else
                    mciGetType = "MPEGAudio2"
                    MsgBox("Hallo")
            End Select
        End If

    End Function

    'Fullscreen?
    Public Sub mciSetFullscreen(ByVal bFullScreen As Boolean)
        ' Reads the current position, then reissues play from it with the fullscreen or window
        ' flag, so switching continues playback; a reply with no number gives Val 0, which
        ' restarts it.
        Dim lRes As Long
        Dim sCommand As String, sReturnString As String
        Dim sPos As String
        sPos = Space$(255)

        On Error Resume Next
        sCommand = "status TempMCI position"
        lRes = mciSendString(sCommand, sPos, Len(sPos), 0)

        If bFullScreen Then
            sCommand = "play TempMCI fullscreen from " & Val(sPos)
            sReturnString = 0
            lRes = mciSendString(sCommand, sReturnString, 0, 0)
        Else
            sCommand = "play TempMCI window from " & Val(sPos)
            sReturnString = 0
            lRes = mciSendString(sCommand, sReturnString, 0, 0)
        End If

    End Sub

    'Video size
    Public Sub mciSetVideoSize(ByVal nX As Long, ByVal nY As Long, ByVal nWidth As Long, ByVal nHeight As Long)
        On Error Resume Next

        Dim lRes As Long
        Dim sCommand As String, sReturnString As String

        ' The arguments are left, top, width and height, so (0, 0, 320, 240) fills a 320 by 240
        ' area at the window's top-left.
        sCommand = "put TempMCI destination at " & nX & " " & nY & " " & nWidth & " " & nHeight
        sReturnString = 0
        lRes = mciSendString(sCommand, sReturnString, 0, 0)
    End Sub

    'Mute?
    Public Sub mciSetMute(ByVal bMute As Boolean)
        On Error Resume Next

        Dim lRes As Long
        Dim sCommand As String, sReturnString As String

        If bMute Then
            sCommand = "set TempMCI audio all off"
            sReturnString = 0
            lRes = mciSendString(sCommand, sReturnString, 0, 0)
        Else
            sCommand = "set TempMCI audio all on"
            sReturnString = 0
            lRes = mciSendString(sCommand, sReturnString, 0, 0)
        End If

    End Sub

    'Open File?
    Public Function mciGetOpenFile() As String

        Dim lRes As Long
        Dim sCommand As String, sReturnString As String

        sReturnString = Space$(255)
        On Error Resume Next
        sCommand = "info TempMCI file"
        lRes = mciSendString(sCommand, sReturnString, Len(sReturnString), 0)
        ' The reply is cut at its first Chr(0).
        mciGetOpenFile = Left(sReturnString, InStr(sReturnString, Chr(0)) - 1)

    End Function

    'Turn video-stretching on
    Public Sub mciSetVideoStretch()
        On Error Resume Next

        Dim lRes As Long
        Dim sCommand As String, sReturnString As String

        sCommand = "window TempMCI stretch"
        sReturnString = 0
        lRes = mciSendString(sCommand, sReturnString, 0, 0)

    End Sub

    'Get Status
    Public Function mciGetStatus() As String

        Dim lRes As Long
        Dim sCommand As String, sReturnString As String

        sReturnString = Space$(255)
        On Error Resume Next
        sCommand = "status TempMCI mode"
        lRes = mciSendString(sCommand, sReturnString, Len(sReturnString), 0)
        ' The mode is a word such as playing, paused or stopped.
        mciGetStatus = Left(sReturnString, InStr(sReturnString, Chr(0)) - 1)

    End Function

    'Get video width
    Public Function mciGetVideoWidth() As Long

        Dim lRes As Long
        Dim sCommand As String, sReturnString As String
        Dim sTemp() As String

        sReturnString = Space$(255)
        On Error Resume Next
        sCommand = "where TempMCI destination"
        lRes = mciSendString(sCommand, sReturnString, Len(sReturnString), 0)
        ' The reply holds left, top, width and height separated by spaces, so index 2 is the
        ' width: "0 0 352 288" gives 352. A shorter reply fails the index, the error is skipped
        ' and the result stays 0.
        sTemp = Split(Left(sReturnString, InStr(sReturnString, Chr(0)) - 1), " ")
        mciGetVideoWidth = Val(sTemp(2))

    End Function

    'Get video height
    Public Function mciGetVideoHeight() As Long

        Dim lRes As Long
        Dim sCommand As String, sReturnString As String
        Dim sTemp() As String

        sReturnString = Space$(255)
        On Error Resume Next
        sCommand = "where TempMCI destination"
        lRes = mciSendString(sCommand, sReturnString, Len(sReturnString), 0)
        ' Same reply as mciGetVideoWidth; index 3 gives 288 for "0 0 352 288".
        sTemp = Split(Left(sReturnString, InStr(sReturnString, Chr(0)) - 1), " ")
        mciGetVideoHeight = Val(sTemp(3))

    End Function

    'Get OpenType
    Public Enum mciType
        fromVideo
        fromSound
    End Enum

    ''' <summary>
    ''' An empty reply up to Chr(0) counts as sound; any text counts as video.
    ''' </summary>
    Public Function mciGetOpenType() As mciType

        Dim lRes As Long
        Dim sCommand As String, sReturnString As String

        sReturnString = Space$(255)
        On Error Resume Next
        sCommand = "where TempMCI destination"
        lRes = mciSendString(sCommand, sReturnString, Len(sReturnString), 0)
        If Left(sReturnString, InStr(sReturnString, Chr(0)) - 1) = "" Then
            mciGetOpenType = mciType.fromSound
        Else
            mciGetOpenType = mciType.fromVideo
        End If

    End Function

    '------------------------------------------------------------------------------
    'Format time in MM:SS-Format
    'nMSec = Milliseconds
    '------------------------------------------------------------------------------
    Public Function mciFormatTime(ByVal nMSec As Long) As String

        Dim nMin As Integer
        Dim nSec As Integer

        ' Int truncates each division: 125400 ms gives 125 seconds and 2 minutes, and then 125 -
        ' 120 = 5 seconds, so "02:05". Minutes are not capped, so 6000000 ms shows "100:00".
        nSec = Int(nMSec / 1000)
        nMin = Int(nSec / 60)
        nSec = nSec - nMin * 60
        mciFormatTime = Format(nMin, "00") & ":" & Format(nSec, "00")

    End Function
#End Region

End Class
