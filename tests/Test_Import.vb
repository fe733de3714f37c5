Imports JK_Bibliotekax_4

Public Class Test_Import
    ''' <summary>
    ''' Importuj fills these on the UI thread and the tests read them after it returns. They hold
    ''' the status list's lines, the status tree's top-level nodes, and whether Zapisz was still
    ''' enabled after the last click. Na_Watku_UI waits for the action to finish, so the reads
    ''' always come after the writes.
    ''' </summary>
    Private _Linie As String(), _Wezly As TreeNode(), _Import_Wlaczony As Boolean

    ' Loads the CSV through Form1 and starts the import, as the user does; returns the company's file.
    Private Function Importuj(_Grupuj As Boolean, _Razy As Integer, Optional _Przed_Importem As Action = Nothing) As String
        ' The company copy is made first, so CDN_DANE points at it before the form starts. The
        ' returned path is the file every assertion reads back.
        Importuj = Nowa_Firma()
        Na_Watku_UI(Sub()
                        ' Nowy_Form1 clears the default instance, so each import starts from a
                        ' fresh Form1 and a freshly read state.
                        Dim _Form As JK_ImportVAT_LANRITRO.Form1 = Nowy_Form1()
                        _Form.CheckBox_GrupujParagon.Checked = _Grupuj
                        ' With _Razy = 2 the same CSV is loaded and saved twice into the same
                        ' company, which the duplicate test needs.
                        For _Raz As Integer = 1 To _Razy
                            Wczytaj(_Form, "lanritro.csv")
                            ' The hook runs after the file is loaded and before the save click, so
                            ' it can change a choice on the form or take the company file away.
                            If _Przed_Importem IsNot Nothing Then _Przed_Importem()
                            _Form.Button_Zapisz.PerformClick()
                        Next
                        _Import_Wlaczony = _Form.Button_Zapisz.Enabled
                        _Linie = Module_Form_Status._Form_Status.ListView_Opis.Items.Cast(Of ListViewItem).Select(Function(i) i.Text).ToArray
                        _Wezly = Module_Form_StatusTree._Form_StatusTree.TreeView_Status.Nodes.Cast(Of TreeNode).ToArray
                    End Sub)
    End Function

    ''' <summary>
    ''' Single fails the test unless exactly one saved entry carries that document number, so a
    ''' missing or doubled entry shows up here.
    ''' </summary>
    Private Shared Function Zapis(_Firma As String, _Dokument As String) As DataRow
        Return Zapisane(_Firma, "RejestryVat").Single(Function(r) r("VaN_Dokument") = _Dokument)
    End Function

    ''' <summary>
    ''' Joins the element to its entry through VaT_VaNID = VaN_VaNID. Single expects exactly one
    ''' element, so the grouped entry, which has one element per rate, is read with Where instead.
    ''' </summary>
    Private Shared Function Element(_Firma As String, _Zapis As DataRow) As DataRow
        Return Zapisane(_Firma, "RejestryVatElementy").Single(Function(r) r("VaT_VaNID") = _Zapis("VaN_VaNID"))
    End Function

    <Fact>
    Public Sub Rozpocznij_import_zapisuje_wiersze_jako_zapisy_VAT()
        Dim _Firma As String = Importuj(False, 1)
        ' After a save the button is disabled and the program is logged out again.
        Assert.False(_Import_Wlaczony)
        Assert.False(JK_Module_Optima.JK_CDN_Logowanie_OPT_Czy_Zalogowano)
        Assert.Equal(10, Zapisane(_Firma, "RejestryVat").Length)
        ' A NIP that a contractor has: that contractor; one that none has: a new one, found again by the next row.
        Assert.Equal("2", Zapis(_Firma, "FV/1/2024")("VaN_PodID"))
        Assert.Equal("2", Zapis(_Firma, "FV/5/2024")("VaN_PodID"))
        ' The contractor whose Knt_KntID is the one FV/2 got. FV/4 carries the same NIP and must
        ' point at the same row.
        Dim _Nowy As DataRow = Zapisane(_Firma, "Kontrahenci").Single(Function(r) r("Knt_KntID") = Zapis(_Firma, "FV/2/2024")("VaN_PodID"))
        Assert.Equal({"5260250274", "5260250274", "Nowa Firma", "Długa 5 lok. 2", "00-950", "Warszawa", "Polska"},
                     {"Knt_Kod", "Knt_Nip", "Knt_Nazwa1", "Knt_Ulica", "Knt_KodPocztowy", "Knt_Miasto", "Knt_Kraj"}.Select(Function(k) _Nowy(k).ToString))
        Assert.Equal(_Nowy("Knt_KntID"), Zapis(_Firma, "FV/4/2024")("VaN_PodID"))
        ' 3 = the two contractors the fresh company has (the count the NIEOKREŚLONY test keeps)
        ' plus the single new one.
        Assert.Equal(3, Zapisane(_Firma, "Kontrahenci").Length)
        ' Without a NIP: !NIEOKREŚLONY!, with the row's name on the entry, and the warning in two lines.
        Dim _Paragon As DataRow = Zapis(_Firma, "FV/3/2024")
        Assert.Equal({"1", "Jan Kowalski", "Krótka 3"}, {_Paragon("VaN_PodID"), _Paragon("VaN_Nazwa1"), _Paragon("VaN_Ulica")})
        Assert.Contains("Błąd dodawania kontrahenta (brak NIP-u): Jan Kowalski", _Linie)
        Assert.Contains("Użyję kontrahenta: !NIEOKREŚLONY!", _Linie)
        ' The register, the dates from issue_date, the payment form przelew, the rate × 100, net and VAT.
        Dim _FV1 As DataRow = Zapis(_Firma, "FV/1/2024")
        ' Left(…, 10) keeps only the date part of each stored date value.
        Assert.Equal({"SPRZEDAŻ", "2024-03-05", "2024-03-05", "2024-03-05", "2"},
                     {_FV1("VaN_Rejestr"), Left(_FV1("VaN_DataZap"), 10), Left(_FV1("VaN_DataOpe"), 10), Left(_FV1("VaN_DataWys"), 10), _FV1("VaN_FPlID")})
        ' Example: rate 0.23 in the file is stored as 23; net 100 gives VAT 23.
        Assert.Equal({"23", "100", "23"}, {"VaT_Stawka", "VaT_Netto", "VaT_VAT"}.Select(Function(k) Element(_Firma, _FV1)(k).ToString))
        ' FV/3 has vat_rate 0.08 in the file, so its element is stored at 8.
        Assert.Equal("8", Element(_Firma, _Paragon)("VaT_Stawka"))
        ' Each saved row's node in the status tree is marked OK.
        Assert.Equal("OK", _Wezly.Last(Function(w) w.Text.EndsWith("dokument: FV/1/2024")).ImageKey)
    End Sub

    <Fact>
    Public Sub Dokument_zapisany_juz_dla_kontrahenta_nie_jest_zapisany_drugi_raz()
        ' Two rounds into one company; the count stays at 10, so the second round added nothing.
        Dim _Firma As String = Importuj(False, 2)
        Assert.Equal(10, Zapisane(_Firma, "RejestryVat").Length)
        Dim _Id As String = Zapis(_Firma, "FV/1/2024")("VaN_VaNID")
        ' The id in the message is the one the first round saved, so the second round was checked
        ' against it.
        Assert.Contains("Błąd generowania zapisu VAT! - duplikacja z dokumentem(ami)(VanID): " & _Id, _Linie)
        Dim _Wezel As TreeNode = _Wezly.Last(Function(w) w.Text.EndsWith("dokument: FV/1/2024"))
        ' Last takes the latest node for the document. The duplicate message is its only child.
        Assert.EndsWith("duplikacja z dokumentem(ami)(VanID): " & _Id, _Wezel.Nodes.Cast(Of TreeNode).Single.Text)
    End Sub

    <Fact>
    Public Sub Grupowanie_sumuje_wiersze_bez_NIP_w_jeden_zapis_na_miesiac()
        Dim _Firma As String = Importuj(True, 1)
        ' Grouping leaves the four rows with a NIP as separate entries. The six rows without one
        ' collapse into a single entry named after their month.
        Assert.Equal({"FV/1/2024", "FV/2/2024", "FV/4/2024", "FV/5/2024", "Paragony z 2024-03"},
                     Zapisane(_Firma, "RejestryVat").Select(Function(r) r("VaN_Dokument").ToString).OrderBy(Function(d) d))
        Dim _Paragony As DataRow = Zapis(_Firma, "Paragony z 2024-03")
        ' The grouped entry is dated the month's last day, 2024-03-31, and goes to contractor 1.
        Assert.Equal({"1", "Paragony z 2024-03", "2024-03-31", "2024-03-31", "2024-03-31", "2"},
                     {_Paragony("VaN_PodID"), _Paragony("VaN_Nazwa1"), Left(_Paragony("VaN_DataZap"), 10), Left(_Paragony("VaN_DataOpe"), 10), Left(_Paragony("VaN_DataWys"), 10), _Paragony("VaN_FPlID")})
        ' One element a rate: FV/3 at 8%, the five others at 23%.
        Assert.Equal({"8 50 4", "23 90 20.7"}, Zapisane(_Firma, "RejestryVatElementy").Where(Function(r) r("VaT_VaNID") = _Paragony("VaN_VaNID")).Select(Function(r) r("VaT_Stawka") & " " & r("VaT_Netto") & " " & r("VaT_VAT")))
    End Sub

    <Fact>
    Public Sub Z_wyborem_NIEOKRESLONY_nieznany_NIP_idzie_na_NIEOKRESLONY_bez_nowego_kontrahenta()
        ' The radio button is set on the default instance, which is the same form Nowy_Form1
        ' showed.
        Dim _Firma As String = Importuj(False, 1, Sub() Global.My.MyProject.Forms.Form1.RadioButton_Nieokreslony.Checked = True)
        Dim _FV2 As DataRow = Zapis(_Firma, "FV/2/2024")
        ' The unknown NIP goes to contractor 1, but the row's name and NIP stay on the entry
        ' itself.
        Assert.Equal({"1", "Nowa Firma", "5260250274"}, {_FV2("VaN_PodID"), _FV2("VaN_Nazwa1"), _FV2("VaN_NipE")})
        Assert.Equal(2, Zapisane(_Firma, "Kontrahenci").Length)
        ' A NIP that a contractor already has still maps to that contractor under this choice.
        Assert.Equal("2", Zapis(_Firma, "FV/1/2024")("VaN_PodID"))
    End Sub

    <Fact>
    Public Sub Nieudane_logowanie_nie_zapisuje_niczego_i_mowi_dlaczego()
        ' Calling Nowa_Firma in the hook makes a second copy, repoints CDN_DANE at it, then moves
        ' that file away. The login therefore finds no company, while the first copy, returned as
        ' _Firma, stays unchanged.
        Dim _Firma As String = Importuj(False, 1, Sub() File.Move(Nowa_Firma(), Path.Combine(Path.GetTempPath, Path.GetRandomFileName)))
        ' The button stays enabled, so the import can be started again.
        Assert.True(_Import_Wlaczony)
        Assert.Contains("Błąd logowania do firmy Firma_Demo: Nie ma firmy 'Firma_Demo'.", _Linie)
        Assert.Empty(Zapisane(_Firma, "RejestryVat"))
    End Sub
End Class
