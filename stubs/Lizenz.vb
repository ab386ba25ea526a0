''' <summary>
''' Stand-in for the licence check that Call-ID Pure Server calls (Lizenz.checkLizenz). The key
''' format is not in these sources, so no key can honestly pass it: every key is refused and the
''' licensed user count is 0. No key, setting or date makes it return more.
''' </summary>
Public Class Lizenz

    Public Shared Function checkLizenz(ByVal Schlüssel As String) As Integer
        Return 0
    End Function

End Class
