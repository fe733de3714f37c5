''' <summary>
''' Holds the shared error-display helpers: a fallback for Nothing or DBNull, and a message box that
''' adds one level of inner exception to the message and titles itself Błąd when the title is empty.
''' </summary>
Public Module Module_JK_Funkcje

    Public Enum _Tlo
        Brak
        SzczegolyBlad
    End Enum

    Public Enum _Ikona
        Blad
    End Enum

    Public Function JK_Null(_Wartosc As Object, _Domyslna As Object) As Object
        If IsNothing(_Wartosc) OrElse IsDBNull(_Wartosc) Then Return _Domyslna
        Return _Wartosc
    End Function

    ' Shows the error, with its inner exception, to the user.
    Public Sub _Bledy_Obsluga_Komunikatow_Catch(_Tytul As String, ex As Exception, Tlo As _Tlo, Ikona As _Ikona)
        Dim _Opis As String = ex.Message
        If IsNothing(ex.InnerException) = False Then _Opis &= vbNewLine & ex.InnerException.Message
        MessageBox.Show(_Opis, IIf(_Tytul = "", "Błąd", _Tytul), MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Sub
End Module
