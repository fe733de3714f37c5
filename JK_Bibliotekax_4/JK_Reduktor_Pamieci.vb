Public Module JK_Reduktor_Pamieci

    ' Frees what the finished work left in memory.
    Public Sub JK_Redukuj_Pamiec()
        GC.Collect()
        GC.WaitForPendingFinalizers()
    End Sub
End Module
