Imports JK_Bibliotekax_4
Imports JK_ImportVAT_LANRITRO

Public Class Test_Start

    <Fact>
    Public Sub Start_otwiera_Form1_z_lista_firm_w_wersji_demo()
        Nowa_Firma()
        ' These are captured inside the Tick on the UI thread and read after Na_Watku_UI returns.
        Dim _Glowny_Form1 As Boolean = False, _Tag As Object = Nothing, _Firmy As Object() = Nothing, _Tytul As String = Nothing
        ' demo is set to False first, so the last assertion shows that the start itself set it.
        JK_ImportVAT_LANRITRO.JK_ImportVAT_LANRITRO.demo = False
        Na_Watku_UI(Sub()
                        ' Application.Run blocks until Form1 closes. The timer fires inside its
                        ' message loop, reads the form, then closes it so Run returns and the
                        ' UI-thread action can finish.
                        Dim _Zegar As New Windows.Forms.Timer With {.Interval = 300}
                        AddHandler _Zegar.Tick, Sub()
                                                    _Zegar.Dispose()
                                                    Dim _Form1 As Form1 = Global.My.MyProject.Forms.Form1
                                                    _Glowny_Form1 = Application.OpenForms.OfType(Of Form1).Single Is _Form1
                                                    _Tag = _Form1.Tag
                                                    _Tytul = _Form1.Text
                                                    _Firmy = _Form1.ComboBox_Bazy_Wielofirmowosc.Items.Cast(Of Object).ToArray
                                                    _Form1.Close()
                                                End Sub
                        _Zegar.Start()
                        ' Clearing the default instance makes Run build a new Form1 as its main
                        ' form.
                        Global.My.MyProject.Forms.Form1 = Nothing
                        Global.My.MyProject.Application.Run(New String() {})
                    End Sub)
        ' Exactly one Form1 is open, and it is the default instance.
        Assert.True(_Glowny_Form1)
        Assert.Equal(True, _Tag)
        Assert.Equal("Import VAT z LANRITRO", _Tytul)
        Assert.Equal({"Firma_Demo"}, _Firmy)
        Assert.True(JK_ImportVAT_LANRITRO.JK_ImportVAT_LANRITRO.demo)
    End Sub

    <Fact>
    Public Sub Bez_danych_systemu_ksiegowego_Tag_False_i_komunikat()
        ' CDN_DANE points at a folder the test never creates.
        Environment.SetEnvironmentVariable("CDN_DANE", Path.Combine(Path.GetTempPath, "brak_folderu"))
        Dim _Komunikat As Boolean = False
        Dim _Form As New Form
        Na_Watku_UI(Sub()
                        ' Registered before the call, because the message box is modal and blocks
                        ' Ustal_Connection. The timer closes the box so the call can return.
                        Po_Otwarciu("Brak połączenia z systemem księgowym", Sub(o)
                                        _Komunikat = True
                                        o.Close()
                                    End Sub)
                        _Wspolpraca_Z_Optima = True
                        Ustal_Connection(_Form, True, "KB;KP", True)
                    End Sub)
        ' Tag False is the form's mark that no connection was made.
        Assert.Equal(False, _Form.Tag)
        Assert.True(_Komunikat)
    End Sub
End Class
