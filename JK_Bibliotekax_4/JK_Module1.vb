Public Module JK_Module1
    Public MyApp_Par_Dodatkowe As New JK_Struktury.MyApp_Par_Dodatkowe_Class
    Public _Wspolpraca_Z_Optima As Boolean = False
    Public _Sprawdzac_Wersje As Boolean = True

    ' Sets the form's Tag to True where the program may go on: working with the accounting system,
    ' that system must answer with its companies. Else Tag is False, and the user is told why.
    Public Sub Ustal_Connection(_Form As Form, _Pokaz_Komunikat As Boolean, _Moduly As String, _Wymagaj_Firmy As Boolean)
        Try
            If _Wspolpraca_Z_Optima Then
                Dim _Firmy As String() = CreateObject("CDNBase.Application").Firmy
                If _Wymagaj_Firmy And _Firmy.Length = 0 Then Throw New Exception("System księgowy nie ma żadnej firmy.")
            End If
            _Form.Tag = True
        Catch ex As Exception
            If _Pokaz_Komunikat Then _Bledy_Obsluga_Komunikatow_Catch("Brak połączenia z systemem księgowym", ex, _Tlo.SzczegolyBlad, _Ikona.Blad)
            _Form.Tag = False
        End Try
    End Sub
End Module
