''' <summary>
''' Maps German holiday names to dates and tells whether a given date is one of those holidays.
''' Fixed holidays come from "dd.MM." text joined to a year and turned into a Date. Movable holidays
''' are fixed day offsets from the Easter Sunday that the private Ostern routine computes. The two
''' getFeiertag overloads hold the same name table; one uses the current year and the other a
''' caller-supplied year. isFeiertag checks the same dates in reverse, parsing a date string and
''' testing it against every fixed and Easter-based holiday of that date's year.
''' </summary>
Public Class expDate

    Public Shared Function getFeiertag(ByVal sFeiertagname As String) As Date
        Dim Feiertag As Date

        ' The name is lowercased, so any mix of capitals matches. A Nothing name throws on ToLower
        ' before any case is tried.
        Select Case sFeiertagname.ToLower
            'Einfache Angaben
            Case "neujahr"
                ' The "dd.MM.yyyy" text becomes a Date through Visual Basic's implicit string
                ' conversion, which reads it with the current culture's date format.
                Feiertag = "01.01." & Now.Year
            Case "hl. drei könige"
                Feiertag = "06.01." & Now.Year
            Case "heilige drei könige"
                Feiertag = "06.01." & Now.Year
            Case "1. mai"
                Feiertag = "01.05." & Now.Year
            Case "erste mai"
                Feiertag = "01.05." & Now.Year
            Case "1 mai"
                Feiertag = "01.05." & Now.Year
            Case "mar. himmelfahrt"
                Feiertag = "15.08." & Now.Year
            Case "maria himmelfahrt"
                Feiertag = "15.08." & Now.Year
            ' The bare word "himmelfahrt" gives 15 August, like Maria Himmelfahrt. The
            ' Easter-based Ascension date needs "chr." or "christi".
            Case "himmelfahrt"
                Feiertag = "15.08." & Now.Year
            Case "t. d. deut. einheit"
                Feiertag = "03.10." & Now.Year
            Case "tag der deutschen einheit"
                Feiertag = "03.10." & Now.Year
            Case "deutschen einheit"
                Feiertag = "03.10." & Now.Year
            Case "reformationstag"
                Feiertag = "31.10." & Now.Year
            Case "allerheiligen"
                Feiertag = "01.11." & Now.Year
            Case "1. weihnachtstag"
                Feiertag = "25.12." & Now.Year
            Case "1 weihnachtstag"
                Feiertag = "25.12." & Now.Year
            Case "2. weihnachtstag"
                Feiertag = "26.12." & Now.Year
            Case "2 weihnachtstag"
                Feiertag = "26.12." & Now.Year

                'Schwieriger .......
            Case "karfreitag"
                Dim result As Date
                ' Easter 2024 is 31 March, so this gives Karfreitag 29 March. The cases below give
                ' Ostermontag 1 April, Christi Himmelfahrt 9 May (+39), Pfingstmontag 20 May (+50)
                ' and Fronleichnam 30 May (+60).
                result = Ostern(Now.Year)
                Feiertag = result.AddDays(-2)

            Case "ostermontag"
                Dim result As Date
                result = Ostern(Now.Year)
                Feiertag = result.AddDays(1)

            Case "chr. himmelfahrt"
                Dim result As Date
                result = Ostern(Now.Year)
                Feiertag = result.AddDays(39)

            Case "christi himmelfahrt"
                Dim result As Date
                result = Ostern(Now.Year)
                Feiertag = result.AddDays(39)

            Case "pfingstmontag"
                Dim result As Date
                result = Ostern(Now.Year)
                Feiertag = result.AddDays(50)

            Case "fronleichnam"
                Dim result As Date
                result = Ostern(Now.Year)
                Feiertag = result.AddDays(60)


        End Select

        ' A name that matches no case leaves Feiertag at the default Date value, 01.01.0001, and
        ' the caller gets that date back.
        Return Feiertag
    End Function
    ''' <summary>
    ''' The year is given as text. Fixed holidays join it to the day text unchanged, while
    ''' Easter-based ones convert it with CInt, so text that is not a number throws in either
    ''' branch.
    ''' </summary>
    Public Shared Function getFeiertag(ByVal sFeiertagname As String, ByVal sJahr As String) As Date
        Dim Feiertag As Date

        Select Case sFeiertagname.ToLower
            'Einfache Angaben
            Case "neujahr"
                Feiertag = "01.01." & sJahr
            Case "hl. drei könige"
                Feiertag = "06.01." & sJahr
            Case "heilige drei könige"
                Feiertag = "06.01." & sJahr
            Case "1. mai"
                Feiertag = "01.05." & sJahr
            Case "erste mai"
                Feiertag = "01.05." & sJahr
            Case "1 mai"
                Feiertag = "01.05." & sJahr
            Case "mar. himmelfahrt"
                Feiertag = "15.08." & sJahr
            Case "maria himmelfahrt"
                Feiertag = "15.08." & sJahr
            Case "himmelfahrt"
                Feiertag = "15.08." & sJahr
            Case "t. d. deut. einheit"
                Feiertag = "03.10." & sJahr
            Case "tag der deutschen einheit"
                Feiertag = "03.10." & sJahr
            Case "deutschen einheit"
                Feiertag = "03.10." & sJahr
            Case "reformationstag"
                Feiertag = "31.10." & sJahr
            Case "allerheiligen"
                Feiertag = "01.11." & sJahr
            Case "1. weihnachtstag"
                Feiertag = "25.12." & sJahr
            Case "1 weihnachtstag"
                Feiertag = "25.12." & sJahr
            Case "2. weihnachtstag"
                Feiertag = "26.12." & sJahr
            Case "2 weihnachtstag"
                Feiertag = "26.12." & sJahr

                'Schwieriger .......
            Case "karfreitag"
                Dim result As Date
                result = Ostern(CInt(sJahr))
                Feiertag = result.AddDays(-2)

            Case "ostermontag"
                Dim result As Date
                result = Ostern(CInt(sJahr))
                Feiertag = result.AddDays(1)

            Case "chr. himmelfahrt"
                Dim result As Date
                result = Ostern(CInt(sJahr))
                Feiertag = result.AddDays(39)

            Case "christi himmelfahrt"
                Dim result As Date
                result = Ostern(CInt(sJahr))
                Feiertag = result.AddDays(39)

            Case "pfingstmontag"
                Dim result As Date
                result = Ostern(CInt(sJahr))
                Feiertag = result.AddDays(50)

            Case "fronleichnam"
                Dim result As Date
                result = Ostern(CInt(sJahr))
                Feiertag = result.AddDays(60)


        End Select

        Return Feiertag
    End Function
    ''' <summary>
    ''' The result is True only for the listed holidays. Sundays and other days fall to Case Else
    ''' and give False.
    ''' </summary>
    Public Shared Function isFeiertag(ByVal sDatum As String) As Boolean

        Dim tDatum As Date


        Try
            ' A string that cannot be read as a date throws here. The user then sees a message box
            ' and the function returns False instead of passing the exception up.
            tDatum = sDatum
        Catch ex As Exception
            MsgBox("Fehler bei der Auswertung vom übergebenen Datum.", MsgBoxStyle.Critical + MsgBoxStyle.OKOnly, "Funktion isFeiertag in LorroZa")
            Return False
        End Try


        ' The cases are tested in order and the first match returns. Equality compares the full
        ' value, so a string carrying a time of day matches none of the midnight holiday dates.
        Select Case tDatum
            'Einfache Angaben
            Case "01.01." & tDatum.Year 'Neujahr
                Return True
            Case "06.01." & tDatum.Year 'Hl. drei Könige
                Return True
            Case "01.05." & tDatum.Year 'tag der Arbeit
                Return True
            Case "15.08." & tDatum.Year 'Mariahimmelfahrt
                Return True
            Case "03.10." & tDatum.Year 'Tag der Dt. Einheit
                Return True
            Case "31.10." & tDatum.Year 'Reformationstag
                Return True
            Case "01.11." & tDatum.Year 'Allerheiligen
                Return True
            Case "25.12." & tDatum.Year 'Erster Weihnachtsfeiertag
                Return True
            Case "26.12." & tDatum.Year 'zweiter Weihnachtsfeiertag
                Return True


                'Schwieriger .......
            Case Ostern(tDatum.Year).AddDays(-2) 'Karfreitag
                Return True
            Case Ostern(tDatum.Year).AddDays(1) 'Ostermontag
                Return True
            Case Ostern(tDatum.Year).AddDays(39) 'Chr. Himmelfahrt
                Return True
            Case Ostern(tDatum.Year).AddDays(50) 'Pfingstmontag
                Return True
            Case Ostern(tDatum.Year).AddDays(60) 'Fronleichnam
                Return True

            Case Else
                Return False
        End Select

    End Function
    ''' <summary>
    ''' Computes Gregorian Easter Sunday for year x as k days after 1 March. For 2024 the steps give
    ''' c=20, e=24, m=-13, a=10, b=4, h=0, g=25, n=3, i1=6 and k=30, which is 31 March.
    ''' </summary>
    Private Shared Function Ostern(ByVal x As Integer) As DateTime
        Dim a, b, c, e, g, h, n, i1, k, m As Integer

        ' Int floors the floating-point quotient, and the result is then stored as an Integer, for
        ' example Int(2024 / 100) = 20.
        c = Int(x / 100) 'Jahrhundert ermitteln
        e = 15 + Int((3 * c + 3) / 4) - Int((8 * c + 13) / 25)
        m = 2 - Int((3 * c + 3) / 4)
        a = x Mod 19
        b = (19 * a + e) Mod 30
        h = Int(b / 29) + (Int(b / 28) - Int(b / 29)) * Int(a / 11)
        g = 21 + b - h
        ' Mod binds tighter than subtraction, so n is 7 minus a remainder and lies between 1 and
        ' 7.
        n = 7 - (x + Int(x / 4) + m) Mod 7
        i1 = 7 - (g - n) Mod 7
        ' g + i1 is Easter's day number counted in March. Subtracting 1 turns it into an offset
        ' from 1 March, so 31 March gives 30.
        k = g + i1 - 1
        Dim datum As String = "01.03." & x
        Dim daDatum As Date
        Dim daD As Double

        ' The OLE Automation date counts whole days as its integer part. Adding k therefore moves
        ' k calendar days, and the result keeps the midnight time of 1 March.
        daDatum = CDate(datum)
        daD = daDatum.ToOADate
        daD = daD + k

        Return DateTime.FromOADate(daD)
    End Function

End Class
