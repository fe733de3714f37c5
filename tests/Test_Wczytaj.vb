Imports JK_Bibliotekax_4.Module_JK_Funkcje
Imports JK_ImportVAT_LANRITRO.JK_ImportVAT_LANRITRO

Public Class Test_Wczytaj

    ''' <summary>
    ''' Returns whether Zapisz became enabled after loading, which the tests take as the sign the
    ''' file was read.
    ''' </summary>
    Private Shared Function Wczytaj_Plik(_Plik As String) As Boolean
        Nowa_Firma()
        Dim _Import As Boolean
        Na_Watku_UI(Sub()
                        Dim _Form As JK_ImportVAT_LANRITRO.Form1 = Nowy_Form1()
                        Wczytaj(_Form, _Plik)
                        _Import = _Form.Button_Zapisz.Enabled
                    End Sub)
        Return _Import
    End Function

    Private Shared Function Kolumna(_Nazwa As String) As Object()
        ' _DataTable is the shared table the load fills. It outlives the form, so it can be read
        ' after Na_Watku_UI returns. JK_Null turns empty cells into Nothing for the comparisons.
        Return _DataTable.Rows.Cast(Of DataRow).Select(Function(r) JK_Null(r(_Nazwa), Nothing)).ToArray
    End Function

    <Fact>
    Public Sub CSV_przez_przycisk_wczytuje_wersje_demo_z_czystymi_NIP()
        Assert.True(Wczytaj_Plik("lanritro.csv"))
        ' Demo: the first 10 of 12 rows (the empty line after FV/3 doesn't end the reading). NIPs lose prefixes, dots, spaces, dashes and invisible characters.
        Assert.Equal(New Object() {"7251801126", "5260250274", Nothing, "5260250274", "7251801126", Nothing, Nothing, Nothing, Nothing, Nothing}, Kolumna("c_nip"))
        ' The whole-line quotes and the trailing ";" are gone; so are "?", the zero-width space and "\N".
        Assert.Equal(New Object() {"FV/1/2024", "FV/2/2024", "FV/3/2024"}, Kolumna("invoice_number").Take(3))
        Assert.Equal(New Object() {"Hurtownia Przykładowa", "Nowa Firma", ""}, Kolumna("biz_name").Take(3))
        ' The rate stays text, with a dot as the decimal separator.
        Assert.Equal("0.08", _DataTable.Rows(2)("vat_rate"))
        Assert.Equal("5250001009", _DataTable.Rows(0)("v_nip"))
    End Sub

    <Fact>
    Public Sub XLSX_przez_przycisk_wczytuje_arkusz_a_pusty_NIP_to_DBNull()
        Assert.True(Wczytaj_Plik("lanritro.xlsx"))
        ' The sheet gives five rows; the second and third have an empty NIP.
        Assert.Equal(New Object() {"7251801126", Nothing, Nothing, "5260250274", "1234563218"}, Kolumna("c_nip"))
        Assert.Equal("2024-04-02", _DataTable.Rows(0)("issue_date"))
        ' The value is held as text with a dot. The dot becomes a comma before CDbl so it can be
        ' compared with 100.5.
        Assert.Equal(100.5, CDbl(_DataTable.Rows(0)("net_value").Replace(".", ",")))
    End Sub

    <Fact>
    Public Sub Anulowany_wybor_pliku_nie_wczytuje_niczego()
        Nowa_Firma()
        Dim _Import As Boolean = True
        Na_Watku_UI(Sub()
                        Dim _Form As JK_ImportVAT_LANRITRO.Form1 = Nowy_Form1()
                        ' The Cancel answer is registered before the click that opens the dialog.
                        Wybierz_Plik(Nothing)
                        _Form.Button_Wczytaj_CSV.PerformClick()
                        _Import = _Form.Button_Zapisz.Enabled
                    End Sub)
        Assert.False(_Import)
        Assert.Equal(0, _DataTable.Rows.Count)
    End Sub

    <Fact>
    Public Sub Plik_bez_kolumny_c_nip_konczy_sie_komunikatem_bledu()
        Nowa_Firma()
        Dim _Import As Boolean = True, _Komunikat As Boolean = False
        Na_Watku_UI(Sub()
                        Dim _Form As JK_ImportVAT_LANRITRO.Form1 = Nowy_Form1()
                        ' Answers the "Błąd" message box so the load can return instead of
                        ' blocking.
                        Po_Otwarciu("Błąd", Sub(o)
                                        _Komunikat = True
                                        o.Close()
                                    End Sub)
                        Wczytaj(_Form, "bez_nip.csv")
                        _Import = _Form.Button_Zapisz.Enabled
                    End Sub)
        Assert.False(_Import)
        Assert.True(_Komunikat)
    End Sub
End Class
