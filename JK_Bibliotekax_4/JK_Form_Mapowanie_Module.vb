Public Module JK_Form_Mapowanie_Module
    Public Function Oddaj_Mapowanie_JM(_Wartosc As String, _Domyslna As String, _Parametr As String, _Mapowanie As String, ParamArray _Opcje() As Object) As String
        Return Oddaj_Mapowanie(_Wartosc, _Domyslna, _Parametr, _Mapowanie)
    End Function

    Public Function Oddaj_Mapowanie_Formy_Platnosci(_Wartosc As String, _Domyslna As String, _Parametr As String, _Mapowanie As String, ParamArray _Opcje() As Object) As String
        Return Oddaj_Mapowanie(_Wartosc, _Domyslna, _Parametr, _Mapowanie)
    End Function

    ''' <summary>
    ''' The mapping (pairs from^to joined by #) is the additional parameter _Parametr, registered with the
    ''' default _Mapowanie when missing, so that the user can change it in the options. A value found in it,
    ''' case ignored, gives its pair; an empty value gives _Domyslna; any other value is kept as it is.
    ''' </summary>
    Private Function Oddaj_Mapowanie(_Wartosc As String, _Domyslna As String, _Parametr As String, _Mapowanie As String) As String
        If MyApp_Par_Dodatkowe.Oddaj(_Parametr) Is Nothing Then MyApp_Par_Dodatkowe.AddNew(_Parametr, _Mapowanie)
        If _Wartosc = "" Then Return _Domyslna
        For Each para In Rejestr_Odczytaj(_Parametr).ToString().Split("#"c)
            Dim z_na = para.Split("^"c)
            If z_na.Length = 2 AndAlso String.Equals(z_na(0), _Wartosc, StringComparison.CurrentCultureIgnoreCase) Then Return z_na(1)
        Next
        Return _Wartosc
    End Function
End Module
