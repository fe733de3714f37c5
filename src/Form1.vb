' A Windows form runs a file import. The constructor registers a Tak/Nie parameter and sets up the
' connection. Load reads that parameter back into _Czy_Adres_Dodatkowy. The XLS or CSV button
' loads a file, and the save button passes CheckBox_GrupujParagon to
' OPT_Zapisz_ZapisyVAT_LANRITRO.
Imports ICDNRVAT
Imports ICDNBase
Imports JK_Bibliotekax_4.Module_JK_Tabele
Imports JK_Bibliotekax_4.JK_Funkcje_Graficzne
Imports JK_Bibliotekax_4.JK_Rejestry
Imports JK_Bibliotekax_4.JK_Struktury.MyApp_Par_Dodatkowe_Class
Imports JK_Bibliotekax_4.JK_Struktury
Imports JK_ImportVAT_LANRITRO.JK_ImportVAT_LANRITRO
Imports JK_Bibliotekax_4
Imports JK_Bibliotekax_4.Module_JK_Licencja

Namespace JK_ImportVAT_LANRITRO
Public Class Form1
    Dim WartosciParagonów

    Public Sub New()
        InitializeComponent()

        ' The parameter is registered with the default "Nie" and the choices Tak and Nie, so
        ' Form1_Load can read it by the same text key.
        JK_Module1.MyApp_Par_Dodatkowe.AddNew("Uzupełniaj tylko adres dodatkowy <Tak/Nie>", "Nie", "", Par_Dodatkowy.MyApp_Par_Dodatkowe_Enum_Typ_Elementow.Lista_możliwości, New String() {"Tak", "Nie"})
        JK_Dodaj_Handler_MouseEnter_Leave(Me)
        _Wspolpraca_Z_Optima = True
        _Sprawdzac_Wersje = False
        Ustal_Connection(Me, True, "KB;KP", True)
        ' End stops the whole application, not just this form, when Tag is False after
        ' Ustal_Connection.
        If Tag = False Then End
    End Sub

    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        demo = _Czy_Wersja_Demo() ' Module_JK_Licencja

        JK_Wielofirmowosc_Module.JK_OPT_Wielofirmowosc(Me, False)
        My.Application.DoEvents()

        ' Matching is done on trimmed upper-case text, so " tak " gives True, while the default
        ' "Nie" gives False.
        _Czy_Adres_Dodatkowy = (Rejestr_Odczytaj("Uzupełniaj tylko adres dodatkowy <Tak/Nie>", False).ToString.Trim.ToUpper = "TAK")
        _load = False
    End Sub


    Private Sub Button_Wczytaj_XLS_Click(sender As Object, e As EventArgs) Handles Button_Wczytaj_XLS.Click
        ' Save is enabled unless the loader returns "Rozpocznij import", compared without regard
        ' to case.
        Button_Zapisz.Enabled = Wczytaj_PLIK_LANRITRO_xls(Me).ToUpper <> "Rozpocznij import".ToUpper
    End Sub

    Private Sub Button_Wczytaj_CSV_Click(sender As Object, e As EventArgs) Handles Button_Wczytaj_CSV.Click
        Button_Zapisz.Enabled = Wczytaj_PLIK_LANRITRO_csv(Me).ToUpper <> "Rozpocznij import".ToUpper
    End Sub

    Private Sub Button_Zapisz_Click(sender As Object, e As EventArgs) Handles Button_Zapisz.Click
        OPT_Zapisz_ZapisyVAT_LANRITRO(CheckBox_GrupujParagon)
    End Sub

    Private Sub ComboBox_Bazy_Wielofirmowosc_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBox_Bazy_Wielofirmowosc.SelectedIndexChanged

    End Sub

End Class
End Namespace
