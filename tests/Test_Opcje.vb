Imports JK_Bibliotekax_4.JK_Rejestry

Public Class Test_Opcje

    <Fact>
    Public Sub Opcja_z_panelu_daje_nowemu_kontrahentowi_tylko_adres_dodatkowy()
        Dim _Firma As String = Nowa_Firma()
        Try
            Na_Watku_UI(Sub()
                            Dim _Form As JK_ImportVAT_LANRITRO.Form1 = Nowy_Form1()
                            _Form.TSB_Opcje.PerformClick()
                            ' Single: the options panel holds exactly one combo box, the option's
                            ' value.
                            Dim _Wartosc As ComboBox = Kontrolki(_Form._Form_Opcje).OfType(Of ComboBox).Single
                            Assert.Equal("Nie", _Wartosc.Text)
                            _Wartosc.SelectedItem = "Tak"
                            _Form._Form_Opcje.Button_Zapisz.PerformClick()
                            Assert.False(_Form._Form_Opcje.Visible)
                            ' The next start reads the option, and the import hands it on.
                            _Form = Nowy_Form1()
                            Assert.True(JK_ImportVAT_LANRITRO.JK_ImportVAT_LANRITRO._Czy_Adres_Dodatkowy)
                            Wczytaj(_Form, "lanritro.csv")
                            _Form.Button_Zapisz.PerformClick()
                        End Sub)
        Finally
            ' Finally writes "Nie" back even when an assertion fails, so later tests see the
            ' default.
            Rejestr_Zapisz("Uzupełniaj tylko adres dodatkowy <Tak/Nie>", "Nie")
        End Try
        Dim _Nowy As DataRow = Zapisane(_Firma, "Kontrahenci").Single(Function(r) r("Knt_Nip").Equals("5260250274"))
        Assert.Equal("Długa 5 lok. 2", _Nowy("Knt_AdresDodatkowy"))
        ' The address goes only into Knt_AdresDodatkowy; the four regular address fields stay
        ' DBNull.
        Assert.Equal({DBNull.Value, DBNull.Value, DBNull.Value, DBNull.Value}, {"Knt_Ulica", "Knt_KodPocztowy", "Knt_Miasto", "Knt_Kraj"}.Select(Function(k) _Nowy(k)))
    End Sub
End Class
