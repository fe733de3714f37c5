' The status list: one line for each step of a task.
Public Class Form_Status
    Inherits Form

    Public ListView_Opis As New ListView With {.Dock = DockStyle.Fill, .View = View.Details, .HeaderStyle = ColumnHeaderStyle.None, .FullRowSelect = True}

    Public Sub New()
        Text = "Status"
        Size = New Size(600, 300)
        ListView_Opis.Columns.Add("", 1000)
        Controls.Add(ListView_Opis)
    End Sub
End Class

Public Module Module_Form_Status
    Public _Form_Status As Form_Status

    ' Adds a line: the prefix #C marks an error, #P a warning whose "|" starts its second line, #S
    ' a detail; the prefix is not shown.
    Public Sub Form_Status_Dodaj_Opis(_Opis As String, _Opcja As Boolean, _Klucz As String, _Opcja2 As Boolean, _Opcja3 As Boolean)
        If _Form_Status Is Nothing OrElse _Form_Status.IsDisposed Then _Form_Status = New Form_Status
        Dim _Kolor As Color = Color.Black
        Dim _Linie As String() = {_Opis}
        Select Case Left(_Opis, 2)
            Case "#C"
                _Kolor = Color.Red
            Case "#P"
                _Kolor = Color.DarkOrange
                _Linie = _Opis.Split("|"c)
            Case "#S"
                _Kolor = Color.Gray
        End Select
        If _Kolor <> Color.Black Then _Linie(0) = Mid(_Linie(0), 3)
        For Each _Linia As String In _Linie
            _Form_Status.ListView_Opis.Items.Add(_Linia).ForeColor = _Kolor
        Next
        _Form_Status.Show()
    End Sub

    ' Clears the list of the last task and hides it until the next line.
    Public Sub Form_Status_Opis_Ukryj_Liste()
        If _Form_Status Is Nothing OrElse _Form_Status.IsDisposed Then Exit Sub
        _Form_Status.ListView_Opis.Items.Clear()
        _Form_Status.Hide()
    End Sub
End Module
