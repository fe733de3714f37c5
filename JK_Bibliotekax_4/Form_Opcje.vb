' The options panel: each parameter registered with MyApp_Par_Dodatkowe, with its value from the
' registry settings, else its default. Zapisz writes the values there and hides the panel.
Public Class Form_Opcje
    Inherits UserControl

    ''' <summary>
    ''' The TableLayoutPanel has two columns, so Pokaz's label and combo for each parameter fall
    ''' into one row.
    ''' </summary>
    Public Panel_Parametry As New TableLayoutPanel With {.Dock = DockStyle.Fill, .ColumnCount = 2, .AutoScroll = True}
    Public WithEvents Button_Zapisz As New Button With {.Text = "Zapisz", .Dock = DockStyle.Bottom}

    Public Sub New()
        BorderStyle = BorderStyle.FixedSingle
        Size = New Size(330, 160)
        Controls.Add(Panel_Parametry)
        Controls.Add(Button_Zapisz)
    End Sub

    Public Sub Pokaz()
        ' Clearing first makes each Pokaz rebuild the rows from the registry instead of adding a
        ' second set.
        Panel_Parametry.Controls.Clear()
        For Each _Par As JK_Struktury.MyApp_Par_Dodatkowe_Class.Par_Dodatkowy In MyApp_Par_Dodatkowe
            ' The combo's Name is the parameter's name, which Button_Zapisz_Click uses as the
            ' registry value name.
            Dim _Wartosc As New ComboBox With {.Name = _Par.Nazwa, .Width = 80}
            If _Par.Typ = JK_Struktury.MyApp_Par_Dodatkowe_Class.Par_Dodatkowy.MyApp_Par_Dodatkowe_Enum_Typ_Elementow.Lista_możliwości Then
                ' A list parameter only takes one of its Lista items.
                _Wartosc.DropDownStyle = ComboBoxStyle.DropDownList
                _Wartosc.Items.AddRange(_Par.Lista)
            End If
            ' The stored value is shown if there is one, else the parameter's default.
            _Wartosc.Text = Rejestr_Odczytaj(_Par.Nazwa, _Par.Domyslna)
            Panel_Parametry.Controls.Add(New Label With {.Text = _Par.Nazwa, .AutoSize = True})
            Panel_Parametry.Controls.Add(_Wartosc)
        Next
        Visible = True
        BringToFront()
    End Sub

    Private Sub Button_Zapisz_Click(sender As Object, e As EventArgs) Handles Button_Zapisz.Click
        ' Only the combos are saved, not the labels, each as its text.
        For Each _Wartosc As ComboBox In Panel_Parametry.Controls.OfType(Of ComboBox)()
            Rejestr_Zapisz(_Wartosc.Name, _Wartosc.Text)
        Next
        Visible = False
    End Sub
End Class
