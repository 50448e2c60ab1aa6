Imports JK_Bibliotekax_4.JK_Rejestry
Imports JK_Bibliotekax_4.Module_JK_Tabele

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The jobs of Form1, through the form as the program makes it, against the stand-in's database of
''' stubs/start-db.sh. Each test numbers its documents with a series of its own.
''' </summary>
Public Class Form1Testy
    ''' <summary>
    ''' xUnit makes a new instance for each test, so these two entries are reset before every test,
    ''' including after tests that change them.
    ''' </summary>
    Public Sub New()
        Rejestr_Zapisz("Dokumenty rozchodowe", "FS;RS")
        Rejestr_Zapisz("Czy ayutomatycznie podmieniać nazwy", "Tak")
    End Sub

    ''' <summary>
    ''' The values come in (index, value) pairs, and fields not given stay Nothing, which
    ''' String.Join writes as empty. For example, Rekord(3, 1, "x") gives "^x^" followed by CRLF.
    ''' </summary>
    Private Shared Function Rekord(liczba_pol As Integer, ParamArray pola() As Object) As String
        Dim f(liczba_pol - 1) As String
        For i = 0 To pola.Length - 1 Step 2
            f(pola(i)) = pola(i + 1)
        Next
        Return String.Join("^", f) & vbCrLf
    End Function

    ''' <summary>
    ''' Each row is code, name, NIP, city, postal code and street. NOWA's long name and country
    ''' prefix, KOW's bare NIP and DETAL's empty fields each cover a different case of the payer
    ''' reading.
    ''' </summary>
    Private Shared ReadOnly Platnicy()() As String = {
        New String() {"NOWA", "Nowa Firma Spółka z ograniczoną odpowiedzialnością oddział w Gdańsku", "PL3333333333", "Gdańsk", "80-001", "Morska 3"},
        New String() {"KOW", "Jan Kowalski", "2222222222", "Kraków", "30-002", "Krótka 2"},
        New String() {"DETAL", "Klient detaliczny", "", "", "", ""}}

    ''' <summary>
    ''' The fields are: 2 code, 9 unit, 10 quantity, 13 price, 15 VAT rate and 21 description. The
    ''' second entry holds two lines. BRAK is left out of the product list on purpose.
    ''' </summary>
    Private Shared ReadOnly Pozycje() As String = {
        Rekord(22, 2, "T1", 9, "PCE", 10, "2.0000", 13, "50.00", 15, "23", 21, "pierwsza"),
        Rekord(22, 2, "NOWY", 9, "L", 10, "1.0000", 13, "10.00", 15, "8") & Rekord(22, 2, "ZW1", 9, "szt", 10, "1.0000", 13, "100.00", 15, "0"),
        Rekord(22, 2, "BRAK", 9, "kg", 10, "3.0000", 13, "1.50", 15, "5")}

    ''' <summary>
    ''' An EPP text as Form1's reader hands it on (records on lines, fields joined by "^"): the product list
    ''' T1, NOWY, ZW1 (exempt) and a document of each type numbered n/series, its payer and lines in turn
    ''' those of Platnicy and Pozycje.
    ''' </summary>
    Private Shared Function Plik_EPP(seria As String, ParamArray typy() As String) As String
        ' Product records put the type in field 0, code in 1, EAN in 3, name in 4, unit in 9 and
        ' rate in 11. ZW1's rate of -2 is what the loading and import tests expect to become the
        ' exempt (ZW) flag.
        Dim tekst = "[INFO]" & vbCrLf & Rekord(24, 0, "1.05", 11, "MAGAZYN") &
            "[NAGLOWEK]" & vbCrLf & "TOWARY" & vbCrLf & "[ZAWARTOSC]" & vbCrLf &
            Rekord(12, 0, "1", 1, "T1", 3, "5900000000011", 4, "Towar pierwszy z pliku", 9, "PCE", 11, "23") &
            Rekord(12, 0, "1", 1, "NOWY", 3, "5900000000028", 4, "Towar nowy", 9, "L", 11, "8") &
            Rekord(12, 0, "2", 1, "ZW1", 4, "Usługa zwolniona", 9, "szt", 11, "-2")
        ' Document i takes payer and lines i Mod 3, so a fourth document again gets NOWA and T1.
        For i = 0 To typy.Length - 1
            Dim p = Platnicy(i Mod 3)
            ' Field 21 holds the issue date and field 22 the document date, as the loading test
            ' expects. Field 33, "Bank", is expected to come back as the payment form "przelew".
            tekst &= "[NAGLOWEK]" & vbCrLf &
                Rekord(62, 0, typy(i), 6, (i + 1) & "/" & seria, 11, p(0), 12, p(1), 14, p(3), 15, p(4), 16, p(5), 17, p(2),
                       21, "20261201000000", 22, "20261202000000", 27, "100.00", 28, "23.00", 29, "123.00", 33, "Bank",
                       34, "20261215000000", 46, "PLN", 59, "Polska") &
                "[ZAWARTOSC]" & vbCrLf & Pozycje(i Mod 3)
        Next
        Return tekst
    End Function

    ''' <summary>
    ''' Goes depth first through every nested control, without c itself.
    ''' </summary>
    Private Shared Function Wszystkie(c As Control) As IEnumerable(Of Control)
        Return c.Controls.Cast(Of Control).SelectMany(Function(k) {k}.Concat(Wszystkie(k)))
    End Function

    ''' <summary>
    ''' As a user: once a window with a button of that text is open, does there what akcja says and clicks
    ''' the button. Gives the texts that window showed.
    ''' </summary>
    Private Shared Function Kliknij_Gdy_Otwarte(przycisk As String, Optional akcja As Action(Of Form) = Nothing) As List(Of String)
        ' The list is returned empty and filled later, on a tick. A Windows Forms timer ticks
        ' through the thread's message loop, and that loop also runs while a dialog opened by the
        ' next call blocks. So this must be called before the action that opens the window.
        Dim teksty As New List(Of String)
        Dim t As New Timer With {.Interval = 100}
        AddHandler t.Tick, Sub()
                               For Each okno In Application.OpenForms.Cast(Of Form).ToList()
                                   Dim b = Wszystkie(okno).OfType(Of Button).FirstOrDefault(Function(x) x.Text = przycisk)
                                   If b Is Nothing Then Continue For
                                   ' The timer is stopped first so that a later tick cannot click
                                   ' again in the same window or in the next one.
                                   t.Stop()
                                   ' The texts are taken before akcja can change them.
                                   teksty.AddRange(New Control() {okno}.Concat(Wszystkie(okno)).Select(Function(c) c.Text))
                                   akcja?.Invoke(okno)
                                   b.PerformClick()
                                   Return
                               Next
                           End Sub
        t.Start()
        Return teksty
    End Function

    Private Shared Function Wczytany_Form1(tekst As String) As Form1
        ' Show lets the form's Load run as in the program. The text then goes straight to
        ' Subiekt_EPP, which takes the place of choosing a file.
        Dim f As New Form1
        f.Show()
        f.Subiekt_EPP(tekst)
        Return f
    End Function

    Private Shared Sub Importuj(f As Form1)
        ' PerformClick does nothing on a disabled button, so the button is enabled first, whatever
        ' loading left it as.
        f.Button_Zapisz.Enabled = True
        f.Button_Zapisz.PerformClick()
    End Sub

    Private Shared Function Dokumenty(seria As String) As DataRow()
        ' Every test shares one database, so documents are told apart by the "/series" ending of
        ' their number. Ordering by ID keeps them in the order they were saved.
        Return Tabela_Select("*", "cdn.DokumentyHaMag", "", "Dok_DokID").Rows.Cast(Of DataRow)().Where(Function(r) r("Dok_NumerPelnyPrw").EndsWith("/" & seria)).ToArray()
    End Function

    Private Shared Function Elementy(dokument As DataRow) As DataRow()
        ' Gives a document's lines in the order they were saved.
        Return Tabela_Select("*", "cdn.ElementyHaMag", "", "Ele_EleID").Rows.Cast(Of DataRow)().Where(Function(r) r("Ele_DokID") = dokument("Dok_DokID")).ToArray()
    End Function

    <Fact>
    Public Sub Start_pokazuje_okno_z_firmami_z_bazy()
        Using f As New Form1
            f.Show()
            Assert.Equal("Import HA z EPP", f.Text)
            Assert.Equal({"Firma Demo", "Hurtownia Test"}, f.ComboBox_Bazy_Wielofirmowosc.Items.Cast(Of String))
            Assert.Equal("Firma Demo", f.ComboBox_Bazy_Wielofirmowosc.Text)
            Assert.True(f.SS_Gorny.Visible And f.SS_Dolny.Visible And f.Button_Wczytaj.Visible And f.Button_Zapisz.Visible)
        End Using
    End Sub

    <Fact>
    Public Sub Wczytanie_daje_dokumenty_rozchodowe_z_platnikami_i_pozycjami()
        ' PZ is not in "FS;RS", set in the constructor, so only three of the four documents are
        ' loaded.
        Using f = Wczytany_Form1(Plik_EPP("W", "FS", "FS", "FS", "PZ"))
            Dim d = f.pDokumenty_HA.Dokumenty_HA
            Assert.Equal(3, f.pDokumenty_HA.Lenght())
            Assert.Equal({"FS 1/W", "FS 2/W", "FS 3/W"}, d.Select(Function(x) x.NumerPelny))
            ' A NIP with a letter prefix is split into country and number. One without a prefix
            ' keeps an empty country, and an empty NIP stays empty in all three parts.
            Assert.Equal({"PL3333333333", "PL", "3333333333"}, {d(0).Platnik.Nip_Pelny, d(0).Platnik.Nip_Kraj, d(0).Platnik.Nip})
            Assert.Equal({"2222222222", "", "2222222222"}, {d(1).Platnik.Nip_Pelny, d(1).Platnik.Nip_Kraj, d(1).Platnik.Nip})
            Assert.Equal({"", "", ""}, {d(2).Platnik.Nip_Pelny, d(2).Platnik.Nip_Kraj, d(2).Platnik.Nip})
            Assert.Equal({"Nowa Firma Spółka z ograniczoną odpowiedzialnością", "oddział w Gdańsku", ""}, {d(0).Platnik.Nazwa1, d(0).Platnik.Nazwa2, d(0).Platnik.Nazwa3})
            Assert.Equal({"Morska 3", "80-001", "Gdańsk", "Polska"}, {d(0).Platnik.Adres.Ulica, d(0).Platnik.Adres.KodPocztowy, d(0).Platnik.Adres.Miasto, d(0).Platnik.Adres.Kraj})
            Assert.Equal({#12/2/2026#, #12/1/2026#, #12/15/2026#}, {d(0).Data_Dokumentu, d(0).Data_Wystawienia, d(0).Termin})
            Assert.Equal({100D, 23D, 123D}, {d(0).RazemNetto, d(0).RazemVAT, d(0).RazemBrutto})
            Assert.Equal("przelew", d(0).FormaPlat)
            Dim t1 = d(0).Pozycje.Single()
            ' The file's unit "PCE" comes out as "SZT" through the default unit mapping.
            Assert.Equal({"T1", "Towar pierwszy z pliku", "SZT", "pierwsza"}, {t1.KodTowaru, t1.Nazwa, t1.JM, t1.Opis})
            Assert.Equal({2D, 50D, 23D}, {t1.Ilosc, t1.CenaWWD, t1.StawkaVAT})
            Dim zw = d(1).Pozycje(1)
            Assert.Equal(JK_Bibliotekax_4.JK_Struktury.StawkaVAT_Flaga_Enum.ZW, zw.StawkaVAT_FLAGA)
            Dim brak = d(2).Pozycje.Single()
            ' A product missing from the list takes its code as its name, and its rate comes from
            ' the line. "kg" has no mapping and stays as it is.
            Assert.Equal({"BRAK", "BRAK", "kg"}, {brak.KodTowaru, brak.Nazwa, brak.JM})
            Assert.Equal(5D, brak.StawkaVAT)
        End Using
    End Sub

    <Fact>
    Public Sub Import_zapisuje_dokumenty_z_kontrahentami_i_towarami()
        Using f = Wczytany_Form1(Plik_EPP("I", "FS", "FS", "FS"))
            Importuj(f)
            Dim d = Dokumenty("I")
            Assert.Equal({"FS 1/I", "FS 2/I", "FS 3/I"}, d.Select(Function(r) r("Dok_NumerPelnyPrw").ToString()))
            ' Every saved document gets type 302 and source warehouse 1. Both dates keep the same
            ' fields as in loading.
            Assert.All(d, Sub(r) Assert.Equal({302, 1, #12/2/2026#, #12/1/2026#}, {r("Dok_TypDokumentu"), r("Dok_MagZrdID"), r("Dok_DataDok"), r("Dok_DataWys")}))
            Dim kontrahenci = Tabela_Select("*", "cdn.Kontrahenci", "", "Knt_KntID").Rows.Cast(Of DataRow)()
            Dim nowy = kontrahenci.Single(Function(k) k("Knt_NipPelny") = "PL3333333333")
            Assert.Equal({"NOWA", "PL", "3333333333", "Morska 3", "Gdańsk"}, {nowy("Knt_Kod"), nowy("Knt_NipKraj"), nowy("Knt_Nip"), nowy("Knt_Ulica"), nowy("Knt_Miasto")})
            ' KOW's NIP already matches a contractor, so no second one is added. NOWA is added
            ' with its code, split NIP and address.
            Assert.Single(kontrahenci, Function(k) CStr(k("Knt_NipPelny")) = "2222222222")
            ' The three documents point to the new contractor, the existing contractor 3 and, for
            ' the payer with no NIP, contractor 1.
            Assert.Equal({nowy("Knt_KntID"), 3, 1}, d.Select(Function(r) r("Dok_PodmiotID")))
            Dim t1 = Elementy(d(0)).Single()
            Assert.Equal({"Towar pierwszy z pliku", 2D, 50D, 23D, 0}, {t1("Ele_TowarNazwa"), t1("Ele_Ilosc"), t1("Ele_CenaT"), t1("Ele_Stawka"), t1("Ele_Flaga")})
            Assert.Equal({"Towar nowy", "Usługa zwolniona"}, Elementy(d(1)).Select(Function(r) r("Ele_TowarNazwa").ToString()))
            Assert.Equal(CInt(JK_Bibliotekax_4.JK_Struktury.StawkaVAT_Flaga_Enum.ZW), Elementy(d(1))(1)("Ele_Flaga"))
            Dim brak = Tabela_Select("*", "cdn.Towary", "", "").Rows.Cast(Of DataRow)().Single(Function(r) r("Twr_Kod") = "BRAK")
            ' BRAK is not in the database before import, and import adds it to cdn.Towary so its
            ' line can point to it.
            Assert.Equal(brak("Twr_TwrID"), Elementy(d(2)).Single()("Ele_TwrID"))
            Assert.Contains("Generuję dokument (3 z 3) : FS 3/I Klient detaliczny", JK_Bibliotekax_4.Module_Form_Status.Form_Status_Opisy.Text)
        End Using
    End Sub

    <Fact>
    Public Sub Wersja_demo_przenosi_dziesiec_dokumentow()
        ' Eleven documents are loaded, but the save stops after ten and writes the demo notice to
        ' the status window.
        Using f = Wczytany_Form1(Plik_EPP("D", Enumerable.Repeat("FS", 11).ToArray()))
            Importuj(f)
            Assert.Equal(10, Dokumenty("D").Length)
            Assert.Contains("Wersja DEMO przenosi max 10 dokumentów!", JK_Bibliotekax_4.Module_Form_Status.Form_Status_Opisy.Text)
        End Using
    End Sub

    <Fact>
    Public Sub Bez_automatycznej_zamiany_nazwy_pyta_uzytkownika()
        ' With "Nie", import asks about each product whose name differs from the database. "Nie
        ' zamieniaj" keeps the database's name on the line.
        Rejestr_Zapisz("Czy ayutomatycznie podmieniać nazwy", "Nie")
        Using f = Wczytany_Form1(Plik_EPP("Q", "FS"))
            Dim pytanie = Kliknij_Gdy_Otwarte("Nie zamieniaj")
            Importuj(f)
            Assert.Contains(pytanie, Function(t) t.Contains("Towar ma inną nazwę niż w Optimie!"))
            Assert.Equal("Towar pierwszy (stara nazwa)", Elementy(Dokumenty("Q").Single()).Single()("Ele_TowarNazwa"))
        End Using
    End Sub

    <Fact>
    Public Sub Bez_firmy_import_pokazuje_blad_logowania_i_nic_nie_zapisuje()
        Using f = Wczytany_Form1(Plik_EPP("L", "FS"))
            ' With no company chosen, the import only shows the login error, which the helper
            ' closes with OK.
            f.ComboBox_Bazy_Wielofirmowosc.Items.Clear()
            Dim komunikat = Kliknij_Gdy_Otwarte("OK")
            Importuj(f)
            Assert.Contains("Błąd logowania", komunikat)
            Assert.Empty(Dokumenty("L"))
        End Using
    End Sub

    <Fact>
    Public Sub Opcje_zapisuja_parametry_ktore_Form1_czyta()
        Using f As New Form1
            f.Show()
            ' The first time, the options window is filled and saved. The second time, it is
            ' changed to "RS" and cancelled. In both cases the clicker is set up before the menu
            ' item that opens the window.
            Kliknij_Gdy_Otwarte("Zapisz", Sub(okno)
                                              Dim o As JK_Bibliotekax_4.Module_Konfiguracja.Form_Konfiguracja = okno
                                              o.Pola("Dokumenty rozchodowe").Text = "FS"
                                              o.Pola("Czy ayutomatycznie podmieniać nazwy").Controls.OfType(Of RadioButton).Single(Function(r) r.Text = "Nie").Checked = True
                                          End Sub)
            f._Form_Opcje.Items(0).PerformClick()
            Kliknij_Gdy_Otwarte("Anuluj", Sub(okno) CType(okno, JK_Bibliotekax_4.Module_Konfiguracja.Form_Konfiguracja).Pola("Dokumenty rozchodowe").Text = "RS")
            f._Form_Opcje.Items(0).PerformClick()
        End Using
        ' Only the saved values remain: "RS" was cancelled, so the reading below takes FS alone
        ' and drops the RS document.
        Assert.Equal({"FS", "Nie"}, {Rejestr_Odczytaj("Dokumenty rozchodowe"), Rejestr_Odczytaj("Czy ayutomatycznie podmieniać nazwy")})
        Using f = Wczytany_Form1(Plik_EPP("O", "FS", "RS", "FS"))
            Assert.Equal(2, f.pDokumenty_HA.Lenght())
        End Using
    End Sub
End Class
