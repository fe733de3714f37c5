Public Module JK_Funkcje_Graficzne

    ' Every button of the control and of the controls in it gets a thicker border while the mouse
    ' is over it.
    Public Sub JK_Dodaj_Handler_MouseEnter_Leave(_Kontrolka As Control)
        For Each _Element As Control In _Kontrolka.Controls
            If TypeOf _Element Is Button Then
                AddHandler _Element.MouseEnter, Sub(s, e) CType(s, Button).FlatAppearance.BorderSize = 2
                AddHandler _Element.MouseLeave, Sub(s, e) CType(s, Button).FlatAppearance.BorderSize = 1
            End If
            JK_Dodaj_Handler_MouseEnter_Leave(_Element)
        Next
    End Sub
End Module
