Public Module JK_Wielofirmowosc_Module

    ' Fills the form's ComboBox_Bazy_Wielofirmowosc with the accounting system's companies and
    ' selects the first.
    Public Sub JK_OPT_Wielofirmowosc(_Form As Object, _Opcja As Boolean)
        Try
            Dim _Combo As ComboBox = _Form.ComboBox_Bazy_Wielofirmowosc
            _Combo.Items.Clear()
            _Combo.Items.AddRange(CreateObject("CDNBase.Application").Firmy)
            If _Combo.Items.Count > 0 Then _Combo.SelectedIndex = 0
        Catch ex As Exception
            _Bledy_Obsluga_Komunikatow_Catch("Lista firm", ex, _Tlo.SzczegolyBlad, _Ikona.Blad)
        End Try
    End Sub
End Module
