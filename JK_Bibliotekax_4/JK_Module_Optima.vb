Public Module JK_Module_Optima
    Public JK_OPT_Login As Object
    Public JK_OPT_Sesja As Object
    Public JK_CDN_Logowanie_OPT_Czy_Zalogowano As Boolean = False

    ' Logs in to the company chosen in the combo as the operator kept in the settings; where that
    ' fails, the status list tells why.
    Public Function JK_CDN_Logowanie_OPT(_Moduly As String, _Combo As ComboBox, _Aplikacja As CDNBase.Application, ByRef _Login As Object, _Opcja As Boolean, _Parametry As Object, _Opcja2 As Boolean) As Boolean
        Try
            _Login = _Aplikacja.Login(Rejestr_Odczytaj("Operator", "ADMIN"), "", _Combo.Text)
            JK_OPT_Login = _Login
            JK_CDN_Logowanie_OPT_Czy_Zalogowano = True
            Return True
        Catch ex As Exception
            Module_Form_Status.Form_Status_Dodaj_Opis("#CBłąd logowania do firmy " & _Combo.Text & ": " & ex.Message, False, "", False, False)
            Return False
        End Try
    End Function

    Public Sub Wylogowanie(_Form As Object, _Opcja As Boolean)
        If JK_OPT_Login IsNot Nothing Then JK_OPT_Login.Wyloguj()
        JK_OPT_Login = Nothing
        JK_OPT_Sesja = Nothing
        JK_CDN_Logowanie_OPT_Czy_Zalogowano = False
    End Sub

    ' Puts the row's contractor on the entry and returns it: where _Nieokreslony, !NIEOKREŚLONY!
    ' (ID 1) with the row's name, address and NIP on the entry itself, else a contractor added to the
    ' session from the row, with only the additional address where _Tylko_Adres_Dodatkowy.
    Public Function JK_OPT_Dodaj_KNT_dla_VAT(_Login As Object, _Sesja As Object, _Vat As CDNRVAT.VAT, _Nieokreslony As Boolean, _Tylko_Adres_Dodatkowy As Boolean, _Adres_Dodatkowy As String, _Kod As String, _Nip As String, _Nazwa As String, _Kod_Pocztowy As String, _Miasto As String, _Ulica As String, _Telefon As String, _Email As String, _Kraj As String) As CDNHeal.Kontrahent
        Dim _Knt As CDNHeal.Kontrahent
        If _Nieokreslony Then
            _Knt = _Sesja.CreateObject("CDN.Kontrahenci").Item("Knt_KntID = 1")
            _Vat.Nazwa1 = _Nazwa
            _Vat.Ulica = _Ulica
            _Vat.KodPocztowy = _Kod_Pocztowy
            _Vat.Miasto = _Miasto
        Else
            _Knt = _Sesja.CreateObject("CDN.Kontrahenci").AddNew
            _Knt.Kod = _Kod
            _Knt.Nip = _Nip
            _Knt.Nazwa1 = _Nazwa
            _Knt.Telefon = _Telefon
            _Knt.Email = _Email
            If _Tylko_Adres_Dodatkowy Then
                _Knt.AdresDodatkowy = _Adres_Dodatkowy
            Else
                _Knt.Ulica = _Ulica
                _Knt.KodPocztowy = _Kod_Pocztowy
                _Knt.Miasto = _Miasto
                _Knt.Kraj = _Kraj
            End If
        End If
        _Vat.PodmiotTyp = _Knt.PodmiotTyp
        _Vat.PodID = _Knt.ID
        _Vat.Podmiot = _Knt
        _Vat.NipE = If(_Nieokreslony, _Nip, _Knt.NipE)
        Return _Knt
    End Function
End Module
