' Stand-in for the licence server, which can't be had here. It always refuses: the program runs
' as the demo, and no key, setting or date passes it.
Public Class Serwer_Licencji

    Public Shared Function Czy_Licencja(_Program As String, _Komputer As String) As Boolean
        Return False
    End Function
End Class
