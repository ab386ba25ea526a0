''' <summary>
''' Beispiel: ruft jede Hilfe der SyviNia-Bibliothek einmal auf.
''' Aufruf: Example Jahr Datum Config-Datei Key Wert Mediendatei Millisekunden
''' </summary>
Module Program

    Sub Main(ByVal args() As String)
        ' Fewer than seven arguments print the usage and end with exit code 1, before any helper
        ' runs.
        If args.Length < 7 Then
            Console.WriteLine("Aufruf: Example <Jahr> <Datum> <Config-Datei> <Key> <Wert> <Mediendatei> <Millisekunden>")
            Environment.Exit(1)
        End If

        'Feiertage des Jahres
        For Each Name As String In New String() {"Neujahr", "Heilige drei Könige", "1. Mai", "Karfreitag", "Ostermontag", "Christi Himmelfahrt", "Pfingstmontag", "Fronleichnam", "Maria Himmelfahrt", "Tag der deutschen Einheit", "Reformationstag", "Allerheiligen", "1. Weihnachtstag", "2. Weihnachtstag"}
            ' getFeiertag takes the year as text. An unknown name gives New Date(), which prints
            ' as 01.01.0001.
            Console.WriteLine(Name & ": " & SyviNia.expDate.getFeiertag(Name, args(0)).ToString("dd.MM.yyyy"))
        Next
        ' The date is read with the current culture. Text with a time part gives False even on a
        ' holiday.
        Console.WriteLine(args(1) & " ist Feiertag: " & SyviNia.expDate.isFeiertag(args(1)))

        'Config-Datei: Key lesen, setzen und speichern
        Dim config As New SyviNia.configmanager(args(2))
        ' Open is False when the file has no appSettings element.
        If Not config.Open() Then
            Console.WriteLine(args(2) & " hat keine appSettings.")
        Else
            Console.WriteLine(args(3) & " vorher: " & config.GetValue(args(3)))
            ' SetValue matches keys without regard to case, changes every match and adds the key
            ' when none exists.
            config.SetValue(args(3), args(4))
            config.Save()
            Console.WriteLine(args(3) & " jetzt: " & config.GetValue(args(3)))
        End If

        'Sound-Hilfen ohne MCI
        Dim Sound As New SyviNia.Sound
        Dim bVideo As Boolean
        ' mciGetType sets bVideo ByRef. A name without a dot gives Nothing and False.
        Console.WriteLine(args(5) & ": " & Sound.mciGetType(args(5), bVideo) & ", Video: " & bVideo)
        ' CLng throws on non-numeric text. The result is minutes:seconds with the milliseconds
        ' dropped.
        Console.WriteLine(args(6) & " ms: " & Sound.mciFormatTime(CLng(args(6))))

        'Formular mit Farbverlauf und abgerundetem Button
        Dim frm As New SyviNia.fromVideo
        Dim btn As New Button
        btn.Text = "Schließen"
        btn.SetBounds(90, 100, 110, 40)
        ' This gives the button a region with corners of radius 16 over its whole size.
        SyviNia.Grafik.Abrunden(btn, 0, 0, btn.Width, btn.Height, 16)
        AddHandler btn.Click, Sub() frm.Close()
        frm.Controls.Add(btn)
        ' The gradient is drawn again on every Paint, so it follows a resized form.
        AddHandler frm.Paint, Sub(sender As Object, e As PaintEventArgs) SyviNia.Grafik.Farbverlauf(frm, e, Color.SteelBlue, Color.White, Drawing2D.LinearGradientMode.Vertical)
        ' Application.Run blocks until the form closes.
        Application.Run(frm)
    End Sub

End Module
