Imports Microsoft.Win32

Public Module JK_Rejestry

    ' The program's settings: HKEY_CURRENT_USER\Software\JK\<program>.
    Private ReadOnly Property Klucz As String
        Get
            ' ProductName keeps the settings of each program using this library apart.
            Return "HKEY_CURRENT_USER\Software\JK\" & Application.ProductName
        End Get
    End Property

    Public Function Rejestr_Odczytaj(_Nazwa As String, _Domyslna As Object) As Object
        ' A value or key not yet written gives Nothing, so the default is returned.
        Return If(Registry.GetValue(Klucz, _Nazwa, Nothing), _Domyslna)
    End Function

    Public Sub Rejestr_Zapisz(_Nazwa As String, _Wartosc As Object)
        ' SetValue creates the key on first save.
        Registry.SetValue(Klucz, _Nazwa, _Wartosc)
    End Sub
End Module
