Public Module JK_Struktury

    ' The program's additional parameters: the options panel lists them, the registry keeps their
    ' values under their names.
    Public Class MyApp_Par_Dodatkowe_Class
        Inherits List(Of Par_Dodatkowy)

        Public Class Par_Dodatkowy
            Public Enum MyApp_Par_Dodatkowe_Enum_Typ_Elementow
                Lista_możliwości
            End Enum

            Public Nazwa As String
            Public Domyslna As String
            Public Opis As String
            Public Typ As MyApp_Par_Dodatkowe_Enum_Typ_Elementow
            Public Lista As String()
        End Class

        ' Registers the parameter; one registered again under its name replaces the earlier.
        Public Sub AddNew(_Nazwa As String, _Domyslna As String, _Opis As String, _Typ As Par_Dodatkowy.MyApp_Par_Dodatkowe_Enum_Typ_Elementow, _Lista As String())
            RemoveAll(Function(p) p.Nazwa = _Nazwa)
            Add(New Par_Dodatkowy With {.Nazwa = _Nazwa, .Domyslna = _Domyslna, .Opis = _Opis, .Typ = _Typ, .Lista = _Lista})
        End Sub
    End Class
End Module
