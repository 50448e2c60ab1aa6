Public Module Module_JK_Funkcje
    ''' <summary>
    ''' Lets the window answer between the steps of a long job.
    ''' </summary>
    Public Sub oo()
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Encodes the text with the key so that a reader of the registry can't see it. Only encoding is
    ''' offered.
    ''' </summary>
    Public Function JK_Kr(_Tekst As String, _Koduj As Boolean, _Klucz As String) As String
        If Not _Koduj Then Throw New NotSupportedException("JK_Kr only encodes.")
        Dim klucz = Text.Encoding.UTF8.GetBytes(_Klucz & "JK_Bibliotekax_4")
        Dim dane = Text.Encoding.UTF8.GetBytes(_Tekst)
        For i = 0 To dane.Length - 1
            dane(i) = dane(i) Xor klucz(i Mod klucz.Length)
        Next
        Return Convert.ToBase64String(dane)
    End Function
End Module
