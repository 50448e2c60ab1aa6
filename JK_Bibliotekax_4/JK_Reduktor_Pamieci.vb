Public Module JK_Reduktor_Pamieci
    ''' <summary>
    ''' Frees the memory that a long job left behind.
    ''' </summary>
    Public Sub JK_Redukuj_Pamiec()
        GC.Collect()
        GC.WaitForPendingFinalizers()
        GC.Collect()
    End Sub
End Module
