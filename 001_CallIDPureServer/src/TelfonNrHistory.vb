''' <summary>
''' One received number with its extension and the local time it arrived.
''' </summary>
Public Class TelefonNrHistory
    Private _Nummer As String
    Private _Zeit As DateTime
    Private _Nebenstelle As String

    Public Sub New(ByVal Nummer As String, ByVal Nebenstelle As String)
        _Nummer = Nummer
        _Nebenstelle = Nebenstelle
        _Zeit = Now()
    End Sub

    ''' <summary>
    ''' Exactly 10 seconds still counts as recent (0); only more than 10 gives 1. If the clock is
    ''' set back, the span turns negative and the entry reads as recent.
    ''' </summary>
    Public Function IsNumber(ByVal Nummer As String, ByVal Nebenstelle As String) As Integer
        'Überprüft, ob die Nummer in der Liste enhalten ist, und ob diese Vor mehr als 10 Sekunden angekommen ist
        'Rückgabewert 
        '1 = Nummer enthalten, älter als 10 sekunden
        '0 = Nummer enthalten, jünger als 10 sekunden
        '-1 = Nummer nicht enthalten


        If Nummer = _Nummer And Nebenstelle = _Nebenstelle Then
            Dim Timeresult As TimeSpan
            Timeresult = New TimeSpan(Now.Ticks - _Zeit.Ticks)

            If Timeresult.TotalSeconds > 10 Then
                Return 1
            Else
                Return 0
            End If
        Else
            Return -1
        End If
    End Function

End Class

Public Class TelfonNrHistoryListe
    Private _Liste As New ArrayList

    ''' <summary>
    ''' The first entry matching both number and extension decides. A recent match returns False
    ''' without renewing its time, so the ten seconds run from the last accepted call. Calls at 0, 8
    ''' and 12 seconds give True, False, True. An older match is replaced by a fresh entry.
    ''' </summary>
    Public Function IsNeueNummer(ByVal Nummer As String, ByVal Nebenstelle As String) As Boolean
        'Überprüft ob die Nummer alt ist.

        Dim Exist As Boolean = False

        For i As Integer = 0 To _Liste.Count - 1
            Select Case _Liste(i).IsNumber(Nummer, Nebenstelle)
                Case -1
                    'Wenn die Nummer nicht in der Liste vorhanden ist, wird sie hinzugefügt und true zurückgegeben

                Case 0
                    'Wenn die Nummer vorhanden ist aber zu neu, wird false zurückgegeben

                    Return False
                    'Wenn die Nummer vorhanden ist aber zu alt, wird sie erneut hinzugefügt und True zurückgegeben
                Case 1
                    ' Returning right after RemoveAt keeps the shifted indexes from being read.
                    _Liste.RemoveAt(i)
                    Dim xNeuHistory As New TelefonNrHistory(Nummer, Nebenstelle)
                    _Liste.Add(xNeuHistory)
                    Return True
            End Select
        Next

        'Die Nummer ist nicht enthalten also, wird sie hinzugefügt.
        Dim xHistory As New TelefonNrHistory(Nummer, Nebenstelle)
        If _Liste.Count <= 0 Then
            _Liste.Add(xHistory)
            Return True
        End If

        ' Entries are only replaced, never dropped, so the list grows by one for each new pair of
        ' number and extension.
        _Liste.Add(xHistory)
        Return True
    End Function
End Class
