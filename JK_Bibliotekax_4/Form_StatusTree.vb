' The status tree: a node for each step of a task, its details under it.
Public Class Form_StatusTree
    Inherits Form

    Public TreeView_Status As New TreeView With {.Dock = DockStyle.Fill, .ImageList = New ImageList}

    Public Sub New()
        Text = "Status"
        Size = New Size(600, 400)
        ' The icons are missing: a blank placeholder for each _TN_Image.
        For Each _Obraz As String In [Enum].GetNames(GetType(_TN_Image))
            TreeView_Status.ImageList.Images.Add(_Obraz, New Bitmap(16, 16))
        Next
        Controls.Add(TreeView_Status)
    End Sub
End Class

Public Module JK_TreeView

    Public Enum _TN_Status
        OK
        Blad
    End Enum

    ' The levels of the tree, from the top.
    Public Enum _TN_Poziom
        Start
        Zapis_VAT
        Informacje
    End Enum

    Public Enum _TN_Image
        Faktura_Sprzedazy_16x16
        Info
        OK
        Blad
    End Enum
End Module

Public Module Module_Form_StatusTree
    Public _Form_StatusTree As Form_StatusTree
    ' The last node of each level: a node added is the last of its level and of the levels below it.
    Private ReadOnly _Ostatnie As New Dictionary(Of _TN_Poziom, TreeNode)

    ' Adds a node: at the top for the level Start, else under the last node of the parent level.
    Public Sub Form_StatusTree_Opis_AddNew(_Status As _TN_Status, _Opis As String, _Poziom As _TN_Poziom, _Indeks As Integer, _Obraz As _TN_Image, _Opcja As Boolean, Tlo As _Tlo, _Poziom_Nadrzedny As _TN_Poziom)
        If _Form_StatusTree Is Nothing OrElse _Form_StatusTree.IsDisposed Then
            _Form_StatusTree = New Form_StatusTree
            _Ostatnie.Clear()
        End If
        Dim _Wezel As New TreeNode(_Opis)
        Dim _Nadrzedny As TreeNode = Nothing
        If _Poziom = _TN_Poziom.Start OrElse Not _Ostatnie.TryGetValue(_Poziom_Nadrzedny, _Nadrzedny) Then
            _Form_StatusTree.TreeView_Status.Nodes.Add(_Wezel)
        Else
            _Nadrzedny.Nodes.Add(_Wezel)
            _Nadrzedny.Expand()
        End If
        Ustaw(_Wezel, _Status, _Obraz, Tlo)
        For Each _Nizszy As _TN_Poziom In [Enum].GetValues(GetType(_TN_Poziom))
            If _Nizszy >= _Poziom Then _Ostatnie(_Nizszy) = _Wezel
        Next
        _Form_StatusTree.Show()
        _Wezel.EnsureVisible()
    End Sub

    ' Changes the last node of the level; its text stays where _Opis is Nothing.
    Public Sub Form_StatusTree_Opis_Zmien(_Status As _TN_Status, _Opis As String, _Poziom As _TN_Poziom, _Indeks As Integer, _Obraz As _TN_Image, _Opcja As Boolean, Tlo As _Tlo)
        Dim _Wezel As TreeNode = Nothing
        If _Form_StatusTree Is Nothing OrElse _Form_StatusTree.IsDisposed OrElse Not _Ostatnie.TryGetValue(_Poziom, _Wezel) Then Exit Sub
        If _Opis IsNot Nothing Then _Wezel.Text = _Opis
        Ustaw(_Wezel, _Status, _Obraz, Tlo)
    End Sub

    Private Sub Ustaw(_Wezel As TreeNode, _Status As _TN_Status, _Obraz As _TN_Image, Tlo As _Tlo)
        _Wezel.ForeColor = IIf(_Status = _TN_Status.Blad, Color.Red, Color.Black)
        _Wezel.BackColor = IIf(Tlo = _Tlo.SzczegolyBlad, Color.MistyRose, Color.Empty)
        _Wezel.ImageKey = _Obraz.ToString
        _Wezel.SelectedImageKey = _Obraz.ToString
    End Sub
End Module
