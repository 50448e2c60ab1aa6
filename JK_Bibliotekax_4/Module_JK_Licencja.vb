Public Module Module_JK_Licencja
    ''' <summary>
    ''' The demo version: no licence is registered, so an import moves at most ten documents.
    ''' </summary>
    Public _Czy_Wersja_Demo As Boolean = True
End Module
