Public Module Module_JK_Licencja

    ' The program runs as the demo unless the licence server confirms its licence.
    Public ReadOnly Property _Czy_Wersja_Demo As Boolean
        Get
            Return Not Serwer_Licencji.Czy_Licencja(Application.ProductName, Environment.MachineName)
        End Get
    End Property
End Module
