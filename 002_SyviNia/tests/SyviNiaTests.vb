''' <summary>
''' Checks the SyviNia helpers: holiday dates, the appSettings manager, media type and time
''' formatting, and the two drawing helpers. The classes share no state. ExpDateTests fixes a German
''' culture before each test so its date strings parse, and ConfigmanagerTests writes a throwaway
''' config file into the temp folder for each case. GrafikTests draw into a bitmap or onto a
''' button's region, so no window has to be shown.
''' </summary>
Public Class ExpDateTests

    ''' <summary>
    ''' xUnit builds a new instance for each test, so every test starts with this culture.
    ''' </summary>
    Public Sub New()
        ' expDate liest seine Datumstexte mit der aktuellen Kultur.
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
    End Sub

    <Fact>
    Public Sub Feiertage2024()
        Assert.Equal(New Date(2024, 1, 1), SyviNia.expDate.getFeiertag("Neujahr", "2024"))
        Assert.Equal(New Date(2024, 10, 3), SyviNia.expDate.getFeiertag("Tag der deutschen Einheit", "2024"))
        ' Easter 2024 fell on 31 March. Karfreitag is two days before it, Ostermontag one day
        ' after, Christi Himmelfahrt 39 days after (9 May), Pfingstmontag 50 days after (20 May)
        ' and Fronleichnam 60 days after (30 May).
        Assert.Equal(New Date(2024, 3, 29), SyviNia.expDate.getFeiertag("Karfreitag", "2024"))
        Assert.Equal(New Date(2024, 4, 1), SyviNia.expDate.getFeiertag("Ostermontag", "2024"))
        Assert.Equal(New Date(2024, 5, 9), SyviNia.expDate.getFeiertag("Christi Himmelfahrt", "2024"))
        Assert.Equal(New Date(2024, 5, 20), SyviNia.expDate.getFeiertag("Pfingstmontag", "2024"))
        Assert.Equal(New Date(2024, 5, 30), SyviNia.expDate.getFeiertag("Fronleichnam", "2024"))
        ' Without a year, the current year is used.
        Assert.Equal(New Date(Now.Year, 12, 26), SyviNia.expDate.getFeiertag("2. Weihnachtstag"))
        ' An unknown name gives the default Date rather than an exception.
        Assert.Equal(New Date(), SyviNia.expDate.getFeiertag("Sankt Nimmerlein", "2024"))
    End Sub

    <Fact>
    Public Sub IsFeiertag()
        ' 20.05.2024 is Pfingstmontag from the list above.
        Assert.True(SyviNia.expDate.isFeiertag("20.05.2024"))
        Assert.True(SyviNia.expDate.isFeiertag("25.12.2024"))
        Assert.False(SyviNia.expDate.isFeiertag("21.05.2024"))
        ' A time part makes the result False even on a holiday.
        Assert.False(SyviNia.expDate.isFeiertag("20.05.2024 10:00"))
    End Sub

End Class

Public Class ConfigmanagerTests

    ''' <summary>
    ''' Wraps Inhalt in a configuration element, in a new temp file for each call.
    ''' </summary>
    Private Function Datei(ByVal Inhalt As String) As String
        Dim Pfad As String = Path.GetTempFileName()
        File.WriteAllText(Pfad, "<?xml version=""1.0"" encoding=""utf-8""?><configuration>" & Inhalt & "</configuration>")
        Return Pfad
    End Function

    <Fact>
    Public Sub LesenSetzenSpeichern()
        ' Two keys that differ only in case.
        Dim Pfad As String = Datei("<appSettings><add key=""Farbe"" value=""blau"" /><add key=""FARBE"" value=""grün"" /></appSettings>")
        Dim config As New SyviNia.configmanager(Pfad)
        Assert.True(config.Open())
        ' Keys keep document order and both spellings.
        Assert.Equal(New String() {"Farbe", "FARBE"}, config.ListKeys())
        Assert.True(config.KeyExists("farbe"))
        ' The lookup ignores case and gives the first match, blau.
        Assert.Equal("blau", config.GetValue("fArBe"))
        ' Both keys match farbe, and both get rot, as the count of three parts below shows: rot is
        ' written twice.
        config.SetValue("farbe", "rot")
        ' A new key is added after the existing ones.
        config.SetValue("Größe", "3")
        config.Save()

        Dim gelesen As New SyviNia.configmanager(Pfad)
        gelesen.Open()
        Assert.Equal(New String() {"Farbe", "FARBE", "Größe"}, gelesen.ListKeys())
        Assert.Equal("rot", gelesen.GetValue("Farbe"))
        Assert.Equal(3, Split(File.ReadAllText(Pfad), "value=""rot""").Length)
        Assert.Equal("3", gelesen.GetValue("größe"))
    End Sub

    <Fact>
    Public Sub OhneOderLeeresAppSettings()
        ' A file without appSettings makes Open return False.
        Assert.False(New SyviNia.configmanager(Datei("")).Open())
        Dim config As New SyviNia.configmanager(Datei("<appSettings></appSettings>"))
        Assert.True(config.Open())
        ' An empty appSettings gives Nothing from ListKeys, not an empty array.
        Assert.Null(config.ListKeys())
        Assert.False(config.KeyExists("Farbe"))
        Assert.Null(config.GetValue("Farbe"))
        ' The constructor already throws for a missing file, before Open is called.
        Assert.Throws(Of FileNotFoundException)(Function() New SyviNia.configmanager(Path.Combine(Path.GetTempPath(), "fehlt.config")))
    End Sub

End Class

Public Class SoundTests

    <Fact>
    Public Sub MciGetType()
        Dim Sound As New SyviNia.Sound
        Dim bVideo As Boolean
        ' Each row holds a file name, the expected type and the expected video flag. Case does not
        ' matter, only the last dot counts (a.b.Mp3), and a short path with "~" works.
        Dim Erwartet As Object(,) = {{"C:\MUSIC~1\SONG.MID", "Sequencer", False}, {"a.wav", "waveaudio", False}, {"a.cda", "CDAudio", False}, {"a.b.Mp3", "MPEGVideo", False}, {"a.wma", "MPEGVideo2", False}, {"a.mpg", "MPEGVideo", True}, {"a.AVI", "AVIVideo", True}, {"a.wmv", "MPEGVideo2", True}}
        For i As Integer = 0 To Erwartet.GetLength(0) - 1
            ' The flag starts opposite to the expected value, which proves mciGetType sets it
            ' every time.
            bVideo = Not Erwartet(i, 2)
            Assert.Equal(Erwartet(i, 1), Sound.mciGetType(Erwartet(i, 0), bVideo))
            Assert.Equal(Erwartet(i, 2), bVideo)
        Next
        bVideo = True
        Assert.Null(Sound.mciGetType("ohnepunkt", bVideo))
        Assert.False(bVideo)
    End Sub

    <Fact>
    Public Sub MciFormatTime()
        Dim Sound As New SyviNia.Sound
        ' 125400 ms is 125 s, which is 2 minutes and 5 seconds, and the 400 ms are dropped. 999 ms
        ' is under one second, so it gives 00:00. 6000000 ms is 100 minutes, and minutes are not
        ' turned into hours.
        Assert.Equal("02:05", Sound.mciFormatTime(125400))
        Assert.Equal("00:00", Sound.mciFormatTime(999))
        Assert.Equal("100:00", Sound.mciFormatTime(6000000))
    End Sub

End Class

Public Class GrafikTests

    <Fact>
    Public Sub FarbverlaufMaltZweiEndfarben()
        Using frm As New SyviNia.fromVideo, Bild As New Bitmap(frm.Width, frm.Height), g As Graphics = Graphics.FromImage(Bild)
            ' Paint arguments over a bitmap let the gradient be checked without drawing on screen.
            SyviNia.Grafik.Farbverlauf(frm, New PaintEventArgs(g, New Rectangle(0, 0, frm.Width, frm.Height)), Color.Red, Color.Blue, Drawing2D.LinearGradientMode.Vertical)
            Dim Oben As Color = Bild.GetPixel(frm.Width \ 2, 0)
            Dim Unten As Color = Bild.GetPixel(frm.Width \ 2, frm.Height - 1)
            ' A margin of 15 allows for blending at the gradient's edges.
            Assert.True(Oben.R > 240 AndAlso Oben.B < 15, Oben.ToString)
            Assert.True(Unten.B > 240 AndAlso Unten.R < 15, Unten.ToString)
        End Using
    End Sub

    <Fact>
    Public Sub AbrundenSetztRegion()
        Using btn As New Button
            btn.Size = New Size(100, 40)
            SyviNia.Grafik.Abrunden(btn, 0, 0, 100, 40, 20)
            Assert.NotNull(btn.Region)
            Using g As Graphics = btn.CreateGraphics()
                ' The centre of a 100×40 button lies inside the rounded region, while the corner
                ' pixel (1,1) is cut away by the radius of 20.
                Assert.True(btn.Region.IsVisible(50, 20, g))
                Assert.False(btn.Region.IsVisible(1, 1, g))
            End Using
        End Using
    End Sub

End Class
