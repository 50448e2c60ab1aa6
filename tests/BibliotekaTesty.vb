Imports JK_Bibliotekax_4.JK_Form_Mapowanie_Module
Imports JK_Bibliotekax_4.JK_Rejestry
Imports JK_Bibliotekax_4.Module_Form_Status

''' <summary>
''' The library's rules that the jobs rest on.
''' </summary>
Public Class BibliotekaTesty
    ''' <summary>
    ''' Oddaj_Mapowanie_JM reads pairs from the text, split by "#" and then by "^". A code matches
    ''' its pair's left side whatever its case, and gives the right side. When the registry entry is
    ''' empty, the default text in the last argument is used and written to the registry.
    ''' </summary>
    <Fact>
    Public Sub Mapowanie_jest_parametrem_z_domyslna_wartoscia()
        ' The Guid makes a registry entry that no earlier run has written, so the first read
        ' starts from an empty value.
        Dim nazwa = "Mapowanie " & Guid.NewGuid().ToString()
        Assert.Equal("", Rejestr_Odczytaj(nazwa))
        Assert.Equal("SZT", Oddaj_Mapowanie_JM("pce", "szt", nazwa, "PCE^SZT#L^LITR"))
        Assert.Equal("PCE^SZT#L^LITR", Rejestr_Odczytaj(nazwa))
        ' An empty code gives back the second argument, "szt", untouched.
        Assert.Equal("szt", Oddaj_Mapowanie_JM("", "szt", nazwa, "PCE^SZT#L^LITR"))
        ' A code with no pair, such as "kg", comes back as it was given.
        Assert.Equal("kg", Oddaj_Mapowanie_JM("kg", "szt", nazwa, "PCE^SZT#L^LITR"))
        ' Once the entry holds a value, that value wins over the default, and the payment form
        ' mapping reads the same entry.
        Rejestr_Zapisz(nazwa, "KG^KILOGRAM")
        Assert.Equal("KILOGRAM", Oddaj_Mapowanie_Formy_Platnosci("kg", "szt", nazwa, "PCE^SZT#L^LITR"))
    End Sub

    <Fact>
    Public Sub Status_koloruje_linie_znacznikiem_ktorego_nie_pokazuje()
        ' The "#C" prefix is not shown; it only gives its line the red colour checked below.
        Form_Status_Dodaj_Opis("#CBłąd testowy")
        Form_Status_Dodaj_Opis("Zwykła linia")
        Assert.True(Form_Status.Visible)
        ' The status text builds up over every test in the run, so the search uses the last match.
        Dim poz = Form_Status_Opisy.Text.LastIndexOf("Błąd testowy")
        ' CR characters are taken out so that the comparison does not depend on how the control
        ' stores line breaks.
        Assert.Equal("Błąd testowy" & vbLf & "Zwykła linia" & vbLf, Form_Status_Opisy.Text.Substring(poz).Replace(vbCr, ""))
        Form_Status_Opisy.Select(poz, 4)
        Assert.Equal(Color.Red.ToArgb(), Form_Status_Opisy.SelectionColor.ToArgb())
    End Sub
End Class
