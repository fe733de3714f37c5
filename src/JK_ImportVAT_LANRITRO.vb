' Imports a CSV or Excel sales listing into the shared _DataTable, then posts it as sales VAT
' register entries through the CDN COM objects. Wczytaj_PLIK_LANRITRO_csv or
' Wczytaj_PLIK_LANRITRO_xls must run first; each replaces _DataTable and normalizes the c_nip,
' v_nip and biz_name columns. OPT_Zapisz_ZapisyVAT_LANRITRO then logs in and calls
' Dodaj_Vat_LANRITRO, which saves one entry per row. When receipt grouping is checked, it also
' calls Dodaj_VatPA_LANRITRO, which sums the rows without a NIP by VAT rate into one entry.
' Progress and errors go to the status list, status tree and status strip of Form1.
Imports System.Data.OleDb
Imports System.IO
Imports JK_Bibliotekax_4
Imports JK_Bibliotekax_4.JK_Module_Optima
Imports JK_Bibliotekax_4.Form_Pusta_Module
Imports JK_Bibliotekax_4.JK_TreeView
Imports JK_Bibliotekax_4.JK_Funkcje_Graficzne
Imports JK_Bibliotekax_4.JK_Module1
Imports JK_Bibliotekax_4.Module_JK_Licencja
Imports JK_Bibliotekax_4.Module_JK_Funkcje
Imports JK_Bibliotekax_4.JK_Reduktor_Pamieci

Namespace JK_ImportVAT_LANRITRO
Public Module JK_ImportVAT_LANRITRO
    Public Podmioty
    ''' <summary>
    ''' Passed unchanged to JK_OPT_Dodaj_KNT_dla_VAT for every contractor created while posting
    ''' invoices.
    ''' </summary>
    Public _Czy_Adres_Dodatkowy As Boolean
    Public GenerujDokumenty_BLAD As Boolean = False
    ''' <summary>
    ''' Progress window shown over the calling form while a file is read, and hidden on both success
    ''' and error.
    ''' </summary>
    Public JK_Progres As New JK_Progress
    ''' <summary>
    ''' Rows of the last loaded file. It is read by both posting routines, and each load replaces it
    ''' with a new, empty table before filling.
    ''' </summary>
    Public _DataTable As DataTable = New DataTable
    Public _load As Boolean = True
    Public _Nip_Nieokreslony As String = ""
    Public tbl_Faktury As New ArrayList
    Public liczba_faktur As Integer = 0
    ''' <summary>
    ''' Only the Excel loader reads this flag, to limit the query to TOP 10 rows. The CSV loader
    ''' uses _Czy_Wersja_Demo instead.
    ''' </summary>
    Public demo As Boolean = True

    ''' <summary>
    ''' The checkbox decides whether rows without a NIP are split off and posted as one grouped
    ''' receipt entry after the invoices.
    ''' </summary>
    Public Sub OPT_Zapisz_ZapisyVAT_LANRITRO(CheckBox_GrupujParagon As CheckBox)

        ' Ends any earlier session first, so the login below starts from a logged-out state.
        If JK_CDN_Logowanie_OPT_Czy_Zalogowano Then
            Wylogowanie(Nothing, False)
        End If

        Dim opt As New CDNBase.Application

        ' Posting happens only when this login returns True. On failure nothing is posted and the
        ' save button stays enabled.
        If JK_CDN_Logowanie_OPT("KB;KP", Form1.ComboBox_Bazy_Wielofirmowosc, opt, JK_OPT_Login, False, Nothing, False) = True Then

            Dim _licznik As Integer = 0
            Module_Form_Status.Form_Status_Opis_Ukryj_Liste()

            ' _licznik goes in ByVal, so its value is still 0 afterwards, and the receipt
            ' routine's numbering starts again from 1.
            Dodaj_Vat_LANRITRO(_licznik)

            If CheckBox_GrupujParagon.Checked = True Then
                Dodaj_VatPA_LANRITRO(_licznik)
            End If

            ' After a logged-in run the session is closed and the save button is disabled, whether
            ' or not single rows failed.
            Wylogowanie(Nothing, False)
            Form1.Button_Zapisz.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Builds one sales VAT entry per selected row, each in its own session, and saves it only when
    ''' the duplicate check finds no match. A failure in one row is logged and the loop goes on to
    ''' the next row.
    ''' </summary>
    Private Sub Dodaj_Vat_LANRITRO(ByVal licznik As Integer)

        If _DataTable.Rows.Count > 0 Then
            Dim _liczba_dokumentow As DataRow()

            ' With grouping on, only rows whose c_nip is not DBNull are taken here, and the null
            ' ones are left to Dodaj_VatPA_LANRITRO. With grouping off, every row is posted
            ' individually.
            If Form1.CheckBox_GrupujParagon.Checked = True Then
                _liczba_dokumentow = _DataTable.Select("not c_nip is null")
            Else
                _liczba_dokumentow = _DataTable.Select()
            End If

            Dim _Max_Row As Integer = _liczba_dokumentow.Length
            Module_Form_Status.Form_Status_Dodaj_Opis(IIf(_Czy_Wersja_Demo = True, "#C", "") & "Liczba dokumentów do przeniesienia: " & _Max_Row & IIf(_Czy_Wersja_Demo = True, " - wersja DEMO przenosi max 10 dokumentów.", ""), False, "", False, False)
            If _Czy_Wersja_Demo = True Then
                Module_Form_StatusTree.Form_StatusTree_Opis_AddNew(_TN_Status.Blad, "Liczba dokumentów do przeniesienia: " & _Max_Row & " - wersja DEMO przenosi max 10 dokumentów.", _TN_Poziom.Start, -1, _TN_Image.Faktura_Sprzedazy_16x16, False, _Tlo.Brak, _TN_Poziom.Start)
            Else
                Module_Form_StatusTree.Form_StatusTree_Opis_AddNew(_TN_Status.OK, "Liczba dokumentów do przeniesienia: " & _Max_Row, _TN_Poziom.Start, -1, _TN_Image.Faktura_Sprzedazy_16x16, False, _Tlo.Brak, _TN_Poziom.Start)
            End If
            Form1.TSL_Status.Font = New Font(Form1.TSL_Status.Font.SystemFontName, 8, FontStyle.Regular)

            ' Each row runs inside its own Try, so a conversion or COM error affects only that
            ' document.
            For Each _DataRow As DataRow In _liczba_dokumentow

                licznik += 1
                Try
                    Module_Form_Status.Form_Status_Dodaj_Opis("(" & licznik & " z " & _Max_Row & ") Generuję zapisy VAT dla kontrahenta: " & IIf(JK_Null(_DataRow("biz_name"), "").ToString.Trim = "", "Paragon", JK_Null(_DataRow("biz_name"), "")) & (_DataRow("invoice_number") & ""), False, "", False, False)
                    Module_Form_StatusTree.Form_StatusTree_Opis_AddNew(_TN_Status.OK, "(" & licznik & " z " & _Max_Row & ") Generuję zapisy VAT dla kontrahenta: " & IIf(JK_Null(_DataRow("biz_name"), "").ToString.Trim = "", "Paragon", JK_Null(_DataRow("biz_name"), "")) & " ; dokument: " & (_DataRow("invoice_number") & ""), _TN_Poziom.Start, -1, _TN_Image.Info, False, _Tlo.Brak, _TN_Poziom.Start)
                    Form_Pusta_Module.TSL_Status_Ustaw_IkoneTekst(Form1, My.Resources.Resources.STOPY_16x16, "(" & licznik & " z " & _Max_Row & ") Generuję zapisy VAT dla kontrahenta: " & vbNewLine & IIf(JK_Null(_DataRow("biz_name"), "").ToString.Trim = "", "Paragon", JK_Null(_DataRow("biz_name"), "")), False, False)
                    My.Application.DoEvents()

                    ' A fresh session per row means Save below commits only this row's entry and
                    ' any contractor created for it.
                    JK_OPT_Sesja = JK_OPT_Login.CreateSession

                    Dim JK_OPT_Vat As CDNRVAT.VAT = JK_OPT_Sesja.CreateObject("CDN.RejestryVat").AddNew

                    Dim JK_OPT_Knt As CDNHeal.Kontrahent = New CDNHeal.KontrahentClass

                    Dim _Czy_Adres_Dodatkowy_Knt As Boolean = _Czy_Adres_Dodatkowy

                    ' Spaces and dashes are removed, so "111-222 33 44" becomes "1112223344"
                    ' before it is passed to contractor creation.
                    Dim _Nip As Object = _DataRow("c_nip").ToString.Replace(" ", "").Replace("-", "").Trim
                    ' A blank biz_name falls back to "firstname lastname" as the contractor's
                    ' short name.
                    Dim _Skrot As Object = IIf(((_DataRow("biz_name") & "").ToString.Trim) = "", (_DataRow("firstname") & "").ToString & " " & (_DataRow("lastname") & "").ToString, (_DataRow("biz_name") & "").ToString)

                    Dim _Adres_Dodatkowy As String
                    Dim _kod_pocztowy As Object
                    Dim _miasto As Object
                    Dim _Ulica As Object

                    ' A full address is used only when both city and address1 columns exist.
                    ' Otherwise only address2 becomes the street, and postcode and city stay
                    ' empty.
                    If _DataRow.Table.Columns.Contains("city") = True And _DataRow.Table.Columns.Contains("address1") = True Then
                        _Adres_Dodatkowy = ((_DataRow("address1") & "").ToString.Trim & " " & (_DataRow("address2") & "").ToString.Trim).Trim
                        _kod_pocztowy = (_DataRow("postal_code") & "").ToString
                        _miasto = (_DataRow("city") & "").ToString
                        _Ulica = ((_DataRow("address1") & "").ToString & " " & (_DataRow("address2") & "").ToString).Trim
                    Else
                        _Adres_Dodatkowy = ""
                        _kod_pocztowy = ""
                        _miasto = ""
                        _Ulica = (_DataRow("address2") & "").ToString.Trim
                    End If

                    ' A non-empty NIP means lookup by Knt_Nip, and apostrophes are doubled to keep
                    ' the filter literal valid. An empty NIP goes to the nieokreślony branch
                    ' below.
                    If (_DataRow("c_nip") & "").ToString.Trim <> "" Then
                        Try
                            JK_OPT_Knt = JK_OPT_Sesja.CreateObject("CDN.Kontrahenci").Item("Knt_Nip='" & IIf((JK_Null(_DataRow("c_nip"), "").ToString.Trim) = "", "Paragon", JK_Null(_DataRow("c_nip"), "")).ToString.Replace(" ", "").Replace("-", "").Trim.Replace("'", "''") & "'")

                            JK_OPT_Vat.PodmiotTyp = JK_OPT_Knt.PodmiotTyp
                            JK_OPT_Vat.PodID = JK_OPT_Knt.ID
                            JK_OPT_Vat.Podmiot = JK_OPT_Knt
                            JK_OPT_Vat.NipE = JK_OPT_Knt.NipE
                        Catch ex As Exception
                            ' Any exception from the lookup or the assignments above ends here,
                            ' and a contractor is obtained from JK_OPT_Dodaj_KNT_dla_VAT instead.
                            ' The nieokreślony radio button decides the mode passed in.
                            JK_OPT_Knt = JK_OPT_Dodaj_KNT_dla_VAT(JK_OPT_Login, JK_OPT_Sesja, JK_OPT_Vat, Form1.RadioButton_Nieokreslony.Checked, _Czy_Adres_Dodatkowy_Knt, _Adres_Dodatkowy, _Nip, _Nip, _Skrot, _kod_pocztowy, _miasto, _Ulica, "", "", "Polska")
                        End Try
                    Else
                        ' Rows reach this branch when c_nip is an empty string rather than DBNull,
                        ' which the CSV loader can leave behind.
                        Module_Form_Status.Form_Status_Dodaj_Opis("#PBłąd dodawania kontrahenta (brak NIP-u): " & _Skrot.Trim & "|Użyję kontrahenta: !NIEOKREŚLONY!", False, "", False, False)
                        JK_OPT_Knt = JK_OPT_Dodaj_KNT_dla_VAT(JK_OPT_Login, JK_OPT_Sesja, JK_OPT_Vat, True, _Czy_Adres_Dodatkowy_Knt, _Adres_Dodatkowy, _Nip, _Nip, _Skrot, _kod_pocztowy, _miasto, _Ulica, "", "", "Polska")
                    End If

                    ' Typ 2 together with the register name "SPRZEDAŻ" files the entry in the
                    ' sales register.
                    JK_OPT_Vat.Dokument = _DataRow("invoice_number")
                    JK_OPT_Vat.JPK_FA = 1
                    JK_OPT_Vat.Typ = 2

                    JK_OPT_Vat.Rejestr = "SPRZEDAŻ"

                    Module_Form_Status.Form_Status_Dodaj_Opis("#S    Ustawiono rejestr: " & JK_OPT_Vat.Rejestr, False, "", False, False)

                    ' Only the first 10 characters of issue_date are parsed, which drops any time
                    ' part. The booking, operation and issue dates all get the same day.
                    JK_OPT_Vat.DataZap = CDate(Format(CDate(Mid(_DataRow("issue_date").ToString, 1, 10)), "yyyy-MM-dd"))
                    JK_OPT_Vat.DataOpe = CDate(Format(CDate(Mid(_DataRow("issue_date").ToString, 1, 10)), "yyyy-MM-dd"))
                    JK_OPT_Vat.DataWys = CDate(Format(CDate(Mid(_DataRow("issue_date").ToString, 1, 10)), "yyyy-MM-dd"))

                    ' The payment form is always the one named 'przelew', whatever the source row
                    ' says.
                    JK_OPT_Vat.FormaPlatnosci = JK_OPT_Sesja.CreateObject("CDN.FormyPlatnosci").Item("FPl_Nazwa='przelew'")

                    Dim JK_OPT_Vat_El As CDNRVAT.VATElement = JK_OPT_Vat.Elementy.AddNew

                    ' The rate is read as a fraction and scaled to percent. "0.23" becomes "0,23"
                    ' and then 23. The dot-to-comma swap expects a comma decimal culture, and a
                    ' blank rate becomes 0.
                    JK_OPT_Vat_El.Stawka = CDbl(IIf((_DataRow("vat_rate") & "").ToString.Replace(".", ",").Trim = "", 0, (_DataRow("vat_rate") & "").ToString.Replace(".", ","))) * 100
                    JK_OPT_Vat_El.Odliczenia = 1
                    JK_OPT_Vat_El.RodzajZakupu = 4

                    ' Unlike rate and VAT, a blank net_value is not defaulted, so CDbl throws and
                    ' the row is logged as failed.
                    JK_OPT_Vat_El.Netto = CDbl((_DataRow("net_value") & "").ToString.Replace(".", ","))
                    JK_OPT_Vat_El.VAT = CDbl(IIf((_DataRow("vat_value") & "").ToString.Replace(".", ",").Trim = "", 0, (_DataRow("vat_value") & "").ToString.Replace(".", ",").Trim))


                    Dim _VanID As String
                    ' An empty string means no duplicate was found. Anything else is the
                    ' conflicting VanID list, and the entry is then left unsaved.
                    _VanID = JK_OPT_Vat.SprawdzDuplikatVATEx(0)
                    If _VanID = "" Then
                        JK_OPT_Sesja.Save()
                        Module_Form_StatusTree.Form_StatusTree_Opis_Zmien(_TN_Status.OK, Nothing, _TN_Poziom.Zapis_VAT, -1, _TN_Image.OK, False, _Tlo.Brak)
                    Else
                        Module_Form_Status.Form_Status_Dodaj_Opis("#CBłąd generowania zapisu VAT! - duplikacja z dokumentem(ami)(VanID): " & _VanID, False, "", False, False)
                        Module_Form_StatusTree.Form_StatusTree_Opis_AddNew(_TN_Status.Blad, "(" & licznik & " z " & _Max_Row & ") Błąd generowania zapisu VAT! - duplikacja z dokumentem(ami)(VanID): " & _VanID, _TN_Poziom.Informacje, -1, _TN_Image.Blad, False, _Tlo.SzczegolyBlad, _TN_Poziom.Zapis_VAT)
                    End If

                Catch ex As Exception
                    ' The inner exception message is appended when present, because COM errors
                    ' often carry the useful text there.
                    If IsNothing(ex.InnerException) = False Then
                        Module_Form_Status.Form_Status_Dodaj_Opis("#CBłąd generowania zapisu VAT! " & vbNewLine & ex.Message & vbNewLine & ex.InnerException.Message, False, "", False, False)
                        Module_Form_StatusTree.Form_StatusTree_Opis_AddNew(_TN_Status.Blad, "Błąd generowania zapisu VAT! " & vbNewLine & ex.Message & vbNewLine & ex.InnerException.Message, _TN_Poziom.Zapis_VAT, -1, _TN_Image.Blad, False, _Tlo.SzczegolyBlad, _TN_Poziom.Zapis_VAT)
                    Else
                        Module_Form_Status.Form_Status_Dodaj_Opis("#CBłąd generowania zapisu VAT! " & vbNewLine & ex.Message, False, "", False, False)
                        Module_Form_StatusTree.Form_StatusTree_Opis_AddNew(_TN_Status.Blad, "Błąd generowania zapisu VAT! " & vbNewLine & ex.Message, _TN_Poziom.Zapis_VAT, -1, _TN_Image.Blad, False, _Tlo.SzczegolyBlad, _TN_Poziom.Zapis_VAT)
                    End If
                End Try
                ' Runs after every row, success or failure, so the form keeps repainting during
                ' long imports.
                My.Application.DoEvents()
                JK_Redukuj_Pamiec()
            Next
            If _Czy_Wersja_Demo = True Then
                Module_Form_Status.Form_Status_Dodaj_Opis("#CWersja DEMO przenosi max 10 dokumentów.", False, "", False, False)
                Module_Form_StatusTree.Form_StatusTree_Opis_AddNew(_TN_Status.Blad, "Wersja DEMO przenosi max 10 dokumentów.", _TN_Poziom.Start, -1, _TN_Image.Blad, False, _Tlo.SzczegolyBlad, _TN_Poziom.Start)
            End If
            My.Application.DoEvents()
        End If

        Form1.TSL_Status.Visible = True
        Form_Pusta_Module.TSL_Status_Ustaw_IkoneTekst(Form1, My.Resources.Resources.META_ZIELONA_16x16, "", False, False)
    End Sub

    ''' <summary>
    ''' Sums the rows without a NIP into one entry for the contractor with Knt_KntID 1, with one
    ''' element per distinct VAT rate. ByRef lets the caller see the counter after the call.
    ''' </summary>
    Private Sub Dodaj_VatPA_LANRITRO(ByRef licznik As Integer)
        'Paragony
        Dim _liczba_dokumentow As DataRow()

        If _DataTable.Rows.Count > 0 Then

            ' Only rows with DBNull c_nip are grouped. Empty-string NIPs from the CSV loader were
            ' already posted one by one.
            If Form1.CheckBox_GrupujParagon.Checked = True Then
                _liczba_dokumentow = _DataTable.Select("c_nip is null")
            Else
                _liczba_dokumentow = _DataTable.Select()
            End If

            Dim _Max_Row As Integer = _liczba_dokumentow.Length
            Module_Form_Status.Form_Status_Dodaj_Opis(IIf(_Czy_Wersja_Demo = True, "#C", "") & "Liczba dokumentów do przeniesienia: " & _Max_Row & IIf(_Czy_Wersja_Demo = True, " - wersja DEMO przenosi max 10 dokumentów.", ""), False, "", False, False)
            If _Czy_Wersja_Demo = True Then
                Module_Form_StatusTree.Form_StatusTree_Opis_AddNew(_TN_Status.Blad, "Liczba dokumentów do przeniesienia: " & _Max_Row & " - wersja DEMO przenosi max 10 dokumentów.", _TN_Poziom.Start, -1, _TN_Image.Faktura_Sprzedazy_16x16, False, _Tlo.Brak, _TN_Poziom.Start)
            Else
                Module_Form_StatusTree.Form_StatusTree_Opis_AddNew(_TN_Status.OK, "Liczba dokumentów do przeniesienia: " & _Max_Row, _TN_Poziom.Start, -1, _TN_Image.Faktura_Sprzedazy_16x16, False, _Tlo.Brak, _TN_Poziom.Start)
            End If

            Module_Form_Status.Form_Status_Dodaj_Opis("Grupowanie zapisów bez NIP do jednego zapisu VAT", False, "", False, False)
            Module_Form_StatusTree.Form_StatusTree_Opis_AddNew(_TN_Status.OK, "Grupowanie zapisów bez NIP do jednego zapisu VAT", _TN_Poziom.Start, -1, _TN_Image.Info, False, _Tlo.Brak, _TN_Poziom.Start)

            ' Both dictionaries are keyed by the rate in percent. Rows at 23 with net 100 and 50
            ' give _zapisy(23)=150, and their VAT amounts sum alongside.
            Dim _zapisy As New Dictionary(Of Double, Double)
            Dim _zapisy_Vat As New Dictionary(Of Double, Double)

            For Each _DataRow As DataRow In _liczba_dokumentow

                licznik += 1
                Module_Form_Status.Form_Status_Dodaj_Opis("(" & licznik & " z " & _Max_Row & ") Sumuję zapisy VAT (dokument: " & _DataRow("invoice_number") & ") dla kontrahenta: " & IIf(JK_Null(_DataRow("biz_name"), "").ToString.Trim = "", "Paragon", JK_Null(_DataRow("biz_name"), "")), False, "", False, False)
                Module_Form_StatusTree.Form_StatusTree_Opis_Zmien(_TN_Status.OK, "(" & licznik & " z " & _Max_Row & ") Sumuję zapisy VAT (dokument: " & _DataRow("invoice_number") & ") dla kontrahenta: " & IIf(JK_Null(_DataRow("biz_name"), "").ToString.Trim = "", "Paragon", JK_Null(_DataRow("biz_name"), "")), _TN_Poziom.Informacje, -1, _TN_Image.Info, False, _Tlo.Brak)
                Form_Pusta_Module.TSL_Status_Ustaw_IkoneTekst(Form1, My.Resources.Resources.STOPY_16x16, "(" & licznik & " z " & _Max_Row & ") Sumuję zapisy VAT (dokument: " & _DataRow("invoice_number") & ")" & vbNewLine & " dla kontrahenta: " & IIf(JK_Null(_DataRow("biz_name"), "").ToString.Trim = "", "Paragon", JK_Null(_DataRow("biz_name"), "")), False, False)
                My.Application.DoEvents()

                Try
                    ' Blank rate, net or VAT becomes 0 here, so only a value that cannot be parsed
                    ' drops the row, through the Catch below.
                    Dim _Stawka As Double = CDbl(IIf((_DataRow("vat_rate") & "").ToString.Replace(".", ",").Trim = "", 0, (_DataRow("vat_rate") & "").ToString.Replace(".", ",").Trim)) * 100
                    Dim _Netto As Double = CDbl(IIf((_DataRow("net_value") & "").ToString.Replace(".", ",").Trim = "", 0, (_DataRow("net_value") & "").ToString.Replace(".", ",").Trim))
                    Dim _Vat As Double = CDbl(IIf((_DataRow("vat_value") & "").ToString.Replace(".", ",").Trim = "", 0, (_DataRow("vat_value") & "").ToString.Replace(".", ",").Trim))
                    ' Both dictionaries get the key together, so the VAT lookup at the same rate
                    ' cannot fail later.
                    If _zapisy.ContainsKey(_Stawka) = False Then
                        _zapisy.Add(_Stawka, 0)
                        _zapisy_Vat.Add(_Stawka, 0)
                    End If
                    _zapisy(_Stawka) += _Netto
                    _zapisy_Vat(_Stawka) += _Vat
                Catch ex As Exception
                    Module_Form_Status.Form_Status_Dodaj_Opis("#CBłąd generowania zapisu VAT! " & vbNewLine & ex.Message, False, "", False, False)
                End Try

            Next

            Try
                ' With no rows summed there is nothing to post, and no session is opened.
                If _zapisy.Count = 0 Then Exit Try
                JK_OPT_Sesja = JK_OPT_Login.CreateSession

                Dim JK_OPT_Vat As CDNRVAT.VAT = JK_OPT_Sesja.CreateObject("CDN.RejestryVat").AddNew

                ' The grouped entry always goes to the contractor with ID 1, whatever the rows
                ' contain.
                Dim JK_OPT_Knt As CDNHeal.Kontrahent = JK_OPT_Sesja.CreateObject("CDN.Kontrahenci").Item(" Knt_KntID = 1 ")
                JK_OPT_Vat.Podmiot = JK_OPT_Knt
                ' The name and document number come from the second column of the first row. Its
                ' first day of the month, plus one month, minus one day, gives that month's last
                ' day, formatted as yyyy-MM.
                JK_OPT_Vat.Nazwa1 = "Paragony z " & Format(CDate(Format(CDate(_liczba_dokumentow(0).Item(1)), "yyyy-MM-01")).AddMonths(1).AddDays(-1), "yyyy-MM")
                JK_OPT_Vat.NipE = JK_OPT_Knt.NipE
                JK_OPT_Vat.Dokument = "Paragony z " & Format(CDate(Format(CDate(_liczba_dokumentow(0).Item(1)), "yyyy-MM-01")).AddMonths(1).AddDays(-1), "yyyy-MM")
                JK_OPT_Vat.JPK_FA = 1
                JK_OPT_Vat.Typ = 2
                JK_OPT_Vat.Rejestr = "SPRZEDAŻ"
                Module_Form_Status.Form_Status_Dodaj_Opis("#S    Ustawiono rejestr: " & JK_OPT_Vat.Rejestr, False, "", False, False)
                ' The three dates are set to the last day of the first row's issue month. Rows
                ' from other months are still summed into this single entry.
                JK_OPT_Vat.DataZap = CDate(Format(CDate(Mid(_liczba_dokumentow(0).Item("issue_date").ToString, 1, 10)), "yyyy-MM-01")).AddMonths(1).AddDays(-1)
                JK_OPT_Vat.DataOpe = CDate(Format(CDate(Mid(_liczba_dokumentow(0).Item("issue_date").ToString, 1, 10)), "yyyy-MM-01")).AddMonths(1).AddDays(-1)
                JK_OPT_Vat.DataWys = CDate(Format(CDate(Mid(_liczba_dokumentow(0).Item("issue_date").ToString, 1, 10)), "yyyy-MM-01")).AddMonths(1).AddDays(-1)
                JK_OPT_Vat.FormaPlatnosci = JK_OPT_Sesja.CreateObject("CDN.FormyPlatnosci").Item("FPl_Nazwa='przelew'")

                ' One element is added per distinct rate, carrying the summed net and VAT for that
                ' rate.
                For Each _Stawka As Double In _zapisy.Keys
                    Dim JK_OPT_Vat_El As CDNRVAT.VATElement = JK_OPT_Vat.Elementy.AddNew

                    JK_OPT_Vat_El.Stawka = _Stawka
                    JK_OPT_Vat_El.Odliczenia = 1
                    JK_OPT_Vat_El.RodzajZakupu = 4
                    JK_OPT_Vat_El.Netto = _zapisy(_Stawka)
                    JK_OPT_Vat_El.VAT = _zapisy_Vat(_Stawka)
                Next

                ' No duplicate check is made here, so running the import again saves a second
                ' grouped entry.
                JK_OPT_Sesja.Save()

                Module_Form_StatusTree.Form_StatusTree_Opis_AddNew(_TN_Status.OK, "Generuję zapis VAT dla Paragony z " & Format(CDate(Format(CDate(_liczba_dokumentow(0).Item(1)), "yyyy-MM-01")).AddMonths(1).AddDays(-1), "yyyy-MM"), _TN_Poziom.Zapis_VAT, -1, _TN_Image.OK, False, _Tlo.Brak, _TN_Poziom.Start)
                Module_Form_StatusTree.Form_StatusTree_Opis_Zmien(_TN_Status.OK, Nothing, _TN_Poziom.Zapis_VAT, -1, _TN_Image.OK, False, _Tlo.Brak)
            Catch ex As Exception
                If IsNothing(ex.InnerException) = False Then
                    Module_Form_Status.Form_Status_Dodaj_Opis("#CBłąd generowania zapisu VAT! " & vbNewLine & ex.Message & vbNewLine & ex.InnerException.Message, False, "", False, False)
                    Module_Form_StatusTree.Form_StatusTree_Opis_AddNew(_TN_Status.Blad, "Błąd generowania zapisu VAT! " & vbNewLine & ex.Message & vbNewLine & ex.InnerException.Message, _TN_Poziom.Zapis_VAT, -1, _TN_Image.Blad, False, _Tlo.SzczegolyBlad, _TN_Poziom.Zapis_VAT)
                Else
                    Module_Form_Status.Form_Status_Dodaj_Opis("#CBłąd generowania zapisu VAT! " & vbNewLine & ex.Message, False, "", False, False)
                    Module_Form_StatusTree.Form_StatusTree_Opis_AddNew(_TN_Status.Blad, "Błąd generowania zapisu VAT! " & vbNewLine & ex.Message, _TN_Poziom.Zapis_VAT, -1, _TN_Image.Blad, False, _Tlo.SzczegolyBlad, _TN_Poziom.Zapis_VAT)
                End If
            End Try

            If _Czy_Wersja_Demo = True Then
                Module_Form_Status.Form_Status_Dodaj_Opis("#CWersja DEMO przenosi max 10 dokumentów.", False, "", False, False)
                Module_Form_StatusTree.Form_StatusTree_Opis_AddNew(_TN_Status.Blad, "Wersja DEMO przenosi max 10 dokumentów.", _TN_Poziom.Start, -1, _TN_Image.Faktura_Sprzedazy_16x16, False, _Tlo.Brak, _TN_Poziom.Start)
            End If

            My.Application.DoEvents()
            JK_Redukuj_Pamiec()
        End If

        Form1.TSL_Status.Visible = True
        Form_Pusta_Module.TSL_Status_Ustaw_IkoneTekst(Form1, My.Resources.Resources.META_ZIELONA_16x16, "", False, False)
    End Sub

    ''' <summary>
    ''' Asks for a CSV file and writes a cleaned copy named "New_&lt;name&gt;" next to it. The copy
    ''' is read through the ACE text driver into _DataTable, the copy is deleted, and the NIP
    ''' columns are normalized. Returns the button caption, with the row count on success.
    ''' </summary>
    Public Function Wczytaj_PLIK_LANRITRO_csv(ByVal _form) As String
        Wczytaj_PLIK_LANRITRO_csv = "Rozpocznij import"

        _DataTable = New DataTable
        Dim op As OpenFileDialog = New OpenFileDialog()

        op.Filter = "Plik CSV|*.csv"
        op.FileName = "*.csv"
        ' A cancelled dialog leaves the placeholder "*.csv", which the check below treats as no
        ' selection. Exit Function then returns the caption already assigned.
        op.ShowDialog()

        If op.FileName <> "*.csv" Then
            JK_Bibliotekax_4.module_jk_progres.JK_Progres_Pokaz_Center_Form(_form, JK_Progres)

            Try
                Dim sRawTextFile, sNewTextFile As String
                Dim oFileIN As StreamReader
                Dim oStrmWrtr As StreamWriter = Nothing

                sRawTextFile = op.FileName
                oFileIN = New StreamReader(sRawTextFile)
                ' new file handling
                sNewTextFile = Replace(op.FileName, op.SafeFileName, "New_" & op.SafeFileName)

                ' The copy keeps the original folder, because the text driver below takes the
                ' folder as its data source and the file name as the table.
                Dim d As String = ""

                Try
                    oStrmWrtr = New StreamWriter(sNewTextFile)
                    ' Each line is cleaned and written straight to the copy, and the loop ends
                    ' when ReadLine returns Nothing at end of file.
                    Do
                        d = oFileIN.ReadLine()

                        If IsNothing(d) = True Then
                            Exit Do
                        End If
                        ' Up to two trailing semicolons are dropped, so "a;b;;" becomes "a;b".
                        If Right(d, 1) = ";" Then
                            d = Mid(d, 1, d.Length - 1)
                        End If
                        If Right(d, 1) = ";" Then
                            d = Mid(d, 1, d.Length - 1)
                        End If
                        ' A line that opens with a quote loses that quote. A quote before ";;" is
                        ' removed and doubled quotes collapse, so "abc";;x becomes abc;;x.
                        If Mid(d, 1, 1) = """" Then
                            d = Mid(d, 2)
                            d = d.Replace(""";;", ";;")
                            d = d.Replace("""""", """")
                        End If

                        ' Question marks, byte order marks and zero-width spaces are removed from
                        ' every line before the driver reads it.
                        d = d.Replace("?", "")
                        d = d.Replace(ChrW(&HFEFF), "")
                        d = d.Replace(ChrW(&H200B), "")

                        oStrmWrtr.WriteLine(d)
                        oStrmWrtr.Flush()
                        My.Application.DoEvents()
                    Loop
                Finally
                    oFileIN.Close()
                    oFileIN = Nothing
                    If IsNothing(oStrmWrtr) = False Then oStrmWrtr.Close()
                    oStrmWrtr = Nothing
                End Try

                ' HDR=Yes takes column names from the first line, which the code below needs
                ' (c_nip, biz_name and the rest). CharacterSet=65001 reads the copy as UTF-8, and
                ' IMEX=1 makes mixed columns read as text.
                Dim b_Conn_Str As String = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & sNewTextFile.Replace("New_" & op.SafeFileName, "") & ";" & "Extended Properties=""Text;HDR=Yes;IMEX=1;FORMAT=CSVDelimited;CharacterSet=65001"""
                Dim _Select As String

                ' In the demo version only the first 10 data rows are loaded.
                _Select = "SELECT " & IIf(_Czy_Wersja_Demo = True, " TOP  10 ", "") & " * FROM [" & "New_" & op.SafeFileName & "]"

                Dim b_Conn As OleDbConnection = New OleDbConnection(b_Conn_Str)
                b_Conn.Open()
                Dim b_Command = New OleDbCommand(_Select, b_Conn)

                ' Populate DataTable with a select statement.
                Dim b_Adapter = New OleDbDataAdapter(b_Command)
                Try
                    ' The Finally releases the connection and deletes the temporary copy even when
                    ' Fill fails. An error during the delete is ignored.
                    b_Adapter.Fill(_DataTable)
                Finally
                    b_Adapter.Dispose()
                    b_Command.Dispose()
                    b_Conn.Close()
                    b_Conn.Dispose()

                    Try
                        File.Delete(sNewTextFile)
                    Catch EX As Exception

                    End Try
                End Try

                ' Cleanup runs on the loaded rows, and AcceptChanges leaves each one marked
                ' unchanged.
                For Each _DataRow As DataRow In _DataTable.Rows

                    If IsDBNull(_DataRow("biz_name")) = False Then
                        _DataRow("biz_name") = _DataRow("biz_name").ToString.Replace("\N", "")
                    End If

                    ' Invisible characters, separators and labels are stripped from c_nip, so "PL
                    ' 111-222-33-44" becomes "1112223344". A result that ends up empty stays an
                    ' empty string and is not set to DBNull.
                    If IsDBNull(_DataRow("c_nip")) = False Then
                        _DataRow("c_nip") = _DataRow("c_nip").Replace(ChrW(&HFEFF), "")
                        _DataRow("c_nip") = _DataRow("c_nip").Replace(ChrW(&H200B), "")
                        _DataRow("c_nip") = _DataRow("c_nip").Replace(ChrW(&HA0), "")

                        _DataRow("c_nip") = _DataRow("c_nip").Replace(ChrW(3) & ChrW(3) & "VAT Reg No" & ChrW(3), "")

                        ' These replacements are case-sensitive here, unlike the Excel path, which
                        ' uppercases first.
                        _DataRow("c_nip") = _DataRow("c_nip").ToString.Replace(ChrW(3), "").Replace(".", "").Replace("VAT ID", "").Replace("PL", "").Replace("NIP", "").Replace("VAT", "").Replace(" ", "").Replace("-", "").Trim
                    End If

                    ' The lowercase "pol-nip" marker is removed from v_nip on every row. A null
                    ' v_nip becomes an empty string.
                    _DataRow("v_nip") = _DataRow("v_nip").ToString.Replace("pol-nip" & ChrW(3) & "NIP" & ChrW(3) & "PL", "").Trim

                    _DataRow.AcceptChanges()
                Next


                JK_Bibliotekax_4.module_jk_progres.JK_Progres_Ukryj(JK_Progres)
                My.Application.DoEvents()

                Wczytaj_PLIK_LANRITRO_csv = "Rozpocznij import, liczba faktur + paragonów: " & _DataTable.Rows.Count
            Catch ex As Exception
                JK_Bibliotekax_4.module_jk_progres.JK_Progres_Ukryj(JK_Progres)
                _Bledy_Obsluga_Komunikatow_Catch("", ex, _Tlo.SzczegolyBlad, _Ikona.Blad)
                Wczytaj_PLIK_LANRITRO_csv = "Rozpocznij import"
            End Try
        Else
            Exit Function
        End If
        Return Wczytaj_PLIK_LANRITRO_csv
    End Function
    ''' <summary>
    ''' Excel counterpart of the CSV loader. It reads the fixed sheet Sheet1 straight from the
    ''' chosen file and applies a similar but case-insensitive NIP cleanup, which also turns empty
    ''' NIPs into DBNull.
    ''' </summary>
    Public Function Wczytaj_PLIK_LANRITRO_xls(ByVal _form) As String
        Wczytaj_PLIK_LANRITRO_xls = "Rozpocznij import"

        _DataTable = New DataTable
        Dim op As OpenFileDialog = New OpenFileDialog()

        op.Filter = "Excel 2007|*.xlsx|Excel 97-2003|*.xls"
        op.FileName = "*.xlsx"
        op.ShowDialog()

        ' Both placeholders count as a cancel, since FileName stays "*.xlsx" even if the user
        ' switched the filter to .xls.
        If op.FileName <> "*.xls" And op.FileName <> "*.xlsx" Then
            JK_Bibliotekax_4.module_jk_progres.JK_Progres_Pokaz_Center_Form(_form, JK_Progres)
            Try
                Dim b_Conn_Str As String
                Dim _Select As String

                ' The ACE driver with Excel 12.0 reads both .xls and .xlsx. HDR=YES takes column
                ' names from the first sheet row.
                b_Conn_Str = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & op.FileName & ";Extended Properties='Excel 12.0;HDR=YES;IMEX=1';"

                ' The TOP 10 limit here follows the module field demo, which starts True, not
                ' _Czy_Wersja_Demo.
                _Select = "SELECT " & IIf(demo = True, " TOP  10 ", "") & " * FROM [" & "Sheet1$]"

                Dim b_Conn As OleDbConnection

                b_Conn = New OleDbConnection(b_Conn_Str)
                b_Conn.Open()
                Dim b_Command = New OleDbCommand(_Select, b_Conn)

                ' Populate DataTable with a select statement.
                Dim b_Adapter = New OleDbDataAdapter(b_Command)
                Try
                    b_Adapter.Fill(_DataTable)
                Finally
                    b_Adapter.Dispose()
                    b_Command.Dispose()
                    b_Conn.Close()
                    b_Conn.Dispose()
                End Try

                For Each _DataRow As DataRow In _DataTable.Rows

                    If IsDBNull(_DataRow("biz_name")) = False Then
                        _DataRow("biz_name") = _DataRow("biz_name").ToString.Replace("\N", "")
                    End If

                    ' Uppercasing first lets "pl", "nip" and "pol-nip" prefixes match the
                    ' uppercase patterns below.
                    If IsDBNull(_DataRow("c_nip")) = False Then
                        _DataRow("c_nip") = _DataRow("c_nip").ToString.ToUpper

                        _DataRow("c_nip") = _DataRow("c_nip").ToString.Replace("\N", "").Trim

                        _DataRow("c_nip") = _DataRow("c_nip").ToString.Replace("POL-NIP" & ChrW(3) & "NIP" & ChrW(3) & "PL", "").Trim
                        _DataRow("c_nip") = _DataRow("c_nip").ToString.Replace(ChrW(&HFEFF), "")
                        _DataRow("c_nip") = _DataRow("c_nip").ToString.Replace(ChrW(&H200B), "")
                        _DataRow("c_nip") = _DataRow("c_nip").ToString.Replace(ChrW(&HA0), "")

                        _DataRow("c_nip") = _DataRow("c_nip").ToString.Replace(ChrW(3) & ChrW(3) & "VAT Reg No" & ChrW(3), "")

                        _DataRow("c_nip") = _DataRow("c_nip").ToString.Replace(ChrW(3), "").Replace(".", "").Replace("POL", "").Replace("VAT ID", "").Replace("PL", "").Replace("NIP", "").Replace(" ", "").Replace("-", "").Trim

                        ' An empty cleaned NIP becomes DBNull, so with grouping on the row is
                        ' summed as a receipt rather than posted as an invoice.
                        If _DataRow("c_nip").ToString.Trim = "" Then
                            _DataRow("c_nip") = DBNull.Value
                        End If
                    End If

                    ' v_nip is overwritten only when stripping the marker leaves text, so a null
                    ' or marker-only value stays as read.
                    If _DataRow("v_nip").ToString.Replace("pol-nip" & ChrW(3) & "NIP" & ChrW(3) & "PL", "").Trim <> "" Then
                        _DataRow("v_nip") = _DataRow("v_nip").ToString.Replace("pol-nip" & ChrW(3) & "NIP" & ChrW(3) & "PL", "").Trim
                    End If

                    _DataRow.AcceptChanges()
                Next

                JK_Bibliotekax_4.module_jk_progres.JK_Progres_Ukryj(JK_Progres)

                My.Application.DoEvents()
                Wczytaj_PLIK_LANRITRO_xls = "Rozpocznij import, liczba faktur + paragonów: " & _DataTable.Rows.Count
            Catch EX As Exception
                JK_Bibliotekax_4.module_jk_progres.JK_Progres_Ukryj(JK_Progres)
                My.Application.DoEvents()

                _Bledy_Obsluga_Komunikatow_Catch("", EX, _Tlo.SzczegolyBlad, _Ikona.Blad)
                Wczytaj_PLIK_LANRITRO_xls = "Rozpocznij import"
            End Try
        Else
            Exit Function
        End If
        Return Wczytaj_PLIK_LANRITRO_xls
    End Function
End Module
End Namespace
