' Reads an EPP text file chosen by the user, turns its product section and selected document
' sections into Dokument_HA_Class objects, and on request writes each one as a warehouse document
' through CDN COM sessions. Wczytaj_PLIK reads the comma-delimited, quote-aware file in
' Windows-1250, rejoins each record's fields with "^" into one string and hands it to Subiekt_EPP,
' which fills pDokumenty_HA and _Magazyn_Z. Zapisz_PLIK logs in and calls Dodaj_HA, which resolves
' the contractor, the source warehouse and each line's product, creating missing products. Loading
' must come before importing, and _Rozchodowe must already be filled by Form1_Load when parsing
' starts.
Imports JK_Bibliotekax_4.JK_Module1
Imports JK_Bibliotekax_4.JK_Funkcje_Graficzne
Imports JK_Bibliotekax_4.Module_Konfiguracja
Imports JK_Bibliotekax_4.JK_Rejestry
Imports System.IO
Imports JK_Bibliotekax_4.module_jk_progres
Imports JK_Bibliotekax_4.Module_JK_Funkcje
Public Class Form1

    Public GenerujDokumenty_BLAD As Boolean = False


    ''' <summary>
    ''' Progress window that Wczytaj_PLIK centers over the form while reading. Wczytaj_PLIK and the
    ''' error path of Subiekt_EPP hide it again.
    ''' </summary>
    Public JK_Progres As New JK_Bibliotekax_4.JK_Progress
    Public _DataTable As New DataTable
    Private Podmioty
    Public _load As Boolean = True
    Private sesja_KNT As CDNBase.AdoSession
    Private typ_pliku_EPP() As String
    Private sprawdzanie_NIP As Boolean = True

    Private tbl_Faktury As New ArrayList
    Private tbl_Towary As New ArrayList

    Public _Uzyj_Kodu_Jako_Akronimu As Boolean = False

    ''' <summary>
    ''' Document-type symbols read from the registry in Form1_Load. In the shown code, only
    ''' _Rozchodowe is used, by Subiekt_EPP to choose which sections become documents.
    ''' </summary>
    Public _Przychodowe As New ArrayList
    Public _Rozchodowe As New ArrayList

    ''' <summary>
    ''' Warehouse symbol taken from field 11 of the file's header record. Dodaj_HA uses it as the
    ''' source warehouse for every document in the file.
    ''' </summary>
    Public _Magazyn_Z As String

#Region "Inicjowanie"
    ''' <summary>
    ''' Registers four extra parameters with their defaults and sets up the connection. If Tag is
    ''' False right after Ustal_Connection, End stops the whole process before the form is shown.
    ''' </summary>
    Public Sub New()
        ' To wywołanie jest wymagane przez projektanta.
        InitializeComponent()
        ' Dodaj dowolny kod inicjujący po wywołaniu funkcji InitializeComponent().
        JK_Bibliotekax_4.JK_Module1.MyApp_Par_Dodatkowe.AddNew("Dokumenty przychodowe", "FZ;RZ")
        ' Defaults such as "FS;RS" are split on ";" in Form1_Load. The parameter names here must
        ' match, character for character, the keys read back in Form1_Load and Dodaj_HA.
        JK_Bibliotekax_4.JK_Module1.MyApp_Par_Dodatkowe.AddNew("Dokumenty rozchodowe", "FS;RS")

        ' Radio-list parameter with the values Tak/Nie. Dodaj_HA trims and uppercases the stored
        ' value and compares it with "TAK", so only that choice enables the option.
        JK_Bibliotekax_4.JK_Module1.MyApp_Par_Dodatkowe.AddNew("Rozliczam podatek w OSS", "Tak", "", JK_Bibliotekax_4.JK_Struktury.MyApp_Par_Dodatkowe_Class.Par_Dodatkowy.MyApp_Par_Dodatkowe_Enum_Typ_Elementow.Lista_radio, New String() {"Tak", "Nie"})
        JK_Bibliotekax_4.JK_Module1.MyApp_Par_Dodatkowe.AddNew("Czy ayutomatycznie podmieniać nazwy", "Tak", "", JK_Bibliotekax_4.JK_Struktury.MyApp_Par_Dodatkowe_Class.Par_Dodatkowy.MyApp_Par_Dodatkowe_Enum_Typ_Elementow.Lista_radio, New String() {"Tak", "Nie"})
        JK_Bibliotekax_4.JK_Funkcje_Graficzne.JK_Dodaj_Handler_MouseEnter_Leave(Me)
        JK_Bibliotekax_4.Module_JK_Tabele._Wspolpraca_Z_Optima = True
        JK_Bibliotekax_4.Module_JK_Tabele._Sprawdzac_Wersje = True
        JK_Bibliotekax_4.Module_JK_Tabele.Ustal_Connection(Me, True, "KB;KP", True)
        ' End terminates the application at once. No further constructor code or Load handler
        ' runs.
        If Me.Tag = False Then End
    End Sub

#End Region


    Private Sub Form1_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        SS_Gorny.Visible = True
        SS_Dolny.Visible = True

        JK_Bibliotekax_4.Module_JK_Licencja._Czy_Wersja_Demo = JK_Bibliotekax_4.Module_JK_Licencja._Czy_Wersja_Demo

        ' Stores under Parametry2 the current time text with 12345 appended, passed twice through
        ' JK_Kr.
        Rejestr_Zapisz("Parametry2", JK_Kr(JK_Kr(Now.ToString & 12345, True, ""), True, ""), False)

        JK_Bibliotekax_4.JK_Wielofirmowosc_Module.JK_OPT_Wielofirmowosc(Me, False)
        My.Application.DoEvents()


        ' Entries are trimmed as a whole and split on ";", but are not uppercased. For example,
        ' "FS;RS" gives "FS" and "RS". Subiekt_EPP uppercases the section symbol before IndexOf,
        ' so a lowercase entry here would never match.
        _Przychodowe.AddRange(JK_Bibliotekax_4.JK_Rejestry.Rejestr_Odczytaj("Dokumenty przychodowe", False).ToString.Trim().Split(";"))
        _Rozchodowe.AddRange(JK_Bibliotekax_4.JK_Rejestry.Rejestr_Odczytaj("Dokumenty rozchodowe", False).ToString.Trim().Split(";"))

        ' Reads Fir_Wartosc from the cdn.Firma row with fir_numer 1494 through the connection set
        ' up in New.
        Dim dane As DataTable = JK_Bibliotekax_4.Module_JK_Tabele.Tabela_Select("Fir_Wartosc", "cdn.Firma", "fir_numer=1494", "", False, 0)
        If dane.Rows.Count > 0 Then
            ' True only when the stored value is "1". With no row, sprawdzanie_NIP keeps its
            ' initial True.
            sprawdzanie_NIP = (dane.Rows(0).Item("Fir_Wartosc") = "1")
        End If

        _load = False

        TSL_Status.Visible = True
        TSL_Status.Text = ""
    End Sub

#Region "Generuj dokumenty"
    ''' <summary>
    ''' Filled by Subiekt_EPP, cleared by Button_Wczytaj_Click, and read by Dodaj_HA.
    ''' </summary>
    Public pDokumenty_HA As JK_Bibliotekax_4.JK_Struktury.Dokumenty_HA_Class
    ''' <summary>
    ''' For each parsed document, Dodaj_HA opens a new session from the shared login and builds a
    ''' new HaMag document. It sets the contractor, warehouse, dates and lines, then saves that
    ''' session only if no line failed. An error in one document is logged and the loop continues
    ''' with the next. Logout happens once, after the loop.
    ''' </summary>
    Public Sub Dodaj_HA()
        If pDokumenty_HA.Dokumenty_HA.Count > 0 Then
            JK_Bibliotekax_4.Module_Form_Status.Form_Status_Dodaj_Opis("Liczba dokumentów do przeniesienia: " & pDokumenty_HA.Dokumenty_HA.Count, False, "", False, False)
            If JK_Bibliotekax_4.Module_JK_Licencja._Czy_Wersja_Demo Then JK_Bibliotekax_4.Module_Form_Status.Form_Status_Dodaj_Opis("#CWersja DEMO przenosi max 10 dokumentów.", False, "", False, False)

            ' Both parameters are read once, before the loop, so changing them during an import
            ' has no effect on it.
            Dim Czy_Zamieniac As Boolean = (JK_Bibliotekax_4.JK_Rejestry.Rejestr_Odczytaj("Czy ayutomatycznie podmieniać nazwy", False).ToString.Trim.ToUpper = "TAK")
            Dim nr_Dok_Licz As Integer = 0
            Dim nr_Dok_Ile As Integer = pDokumenty_HA.Dokumenty_HA.Count
            Dim Czy_OSS As Boolean = (JK_Bibliotekax_4.JK_Rejestry.Rejestr_Odczytaj("Rozliczam podatek w OSS", False).ToString.Trim.ToUpper = "TAK")
            ' Cleared by any failing line and reset to True at the start of every document. A
            ' failure therefore withholds only that document.
            Dim Czy_Zapisac_Dokument As Boolean = True
            For Each m In pDokumenty_HA.Dokumenty_HA
                Try

                    nr_Dok_Licz += 1
                    JK_Bibliotekax_4.Module_Form_Status.Form_Status_Dodaj_Opis("#NGeneruję dokument (" & nr_Dok_Licz & " z " & nr_Dok_Ile & ") : " & m.NumerPelny & " " & m.Platnik.Nazwa, False, "", False, False)
                    TSL_Status.Text = "(" & nr_Dok_Licz & " z " & nr_Dok_Ile & ") " & m.NumerPelny & vbNewLine & m.Platnik.Nazwa
                    My.Application.DoEvents()

                    Try
                        ' Each document gets its own session. A withheld document's unsaved
                        ' objects are never committed by a later Save, which runs on a different
                        ' session.
                        Module_OPT.JK_OPT_Sesja = Module_OPT.JK_OPT_Login.CreateSession()
                        Czy_Zapisac_Dokument = True


                        Dim xl As CDNHlmn.DokumentHaMag = Module_OPT.JK_OPT_Sesja.CreateObject("CDN.DokumentyHaMag").AddNew
                        With xl
                            ' These fixed values are set for every document, whatever
                            ' Typ_Dokumentu the file gave it.
                            .Rodzaj = 302100
                            .TypDokumentu = 302


                            Dim xpodmiot As CDNHeal.Kontrahent

                            JK_Bibliotekax_4.Module_Form_Status.Form_Status_Dodaj_Opis_Debug("#S      Ustawianie kontrahenta...", False, "", False)
                            ' With CheckBox1 checked, lookups run in this order: full NIP, then
                            ' country plus NIP, then NIP alone, then Kod. Each Item call that
                            ' throws passes on to the next. Quotes are doubled to keep the filter
                            ' literal valid. An empty NIP is replaced by the text "Pusta wartość",
                            ' so it does not match contractors whose NIP is empty.
                            If CheckBox1.Checked = True Then
                                Try
                                    JK_Bibliotekax_4.Module_Form_Status.Form_Status_Dodaj_Opis_Debug("#S      szukam po nipie pełnym...", False, "", False)
                                    xpodmiot = Module_OPT.JK_OPT_Sesja.CreateObject("CDN.Kontrahenci").Item(" Knt_NipPelny = '" & IIf(m.Platnik.Nip_Pelny = "", "Pusta wartość", Replace(m.Platnik.Nip_Pelny, "'", "''")) & "' ")
                                Catch ex As Exception
                                    Try
                                        JK_Bibliotekax_4.Module_Form_Status.Form_Status_Dodaj_Opis_Debug("#S      szukam po nip_kraj + nip...", False, "", False)
                                        xpodmiot = Module_OPT.JK_OPT_Sesja.CreateObject("CDN.Kontrahenci").Item(" Knt_NipKraj = '" & Replace(m.Platnik.Nip_Kraj, "'", "''") & "' and Knt_Nip = '" & IIf(m.Platnik.Nip = "", "Pusta wartość", Replace(m.Platnik.Nip, "'", "''")) & "' ")
                                    Catch ex_2 As Exception

                                        Try
                                            JK_Bibliotekax_4.Module_Form_Status.Form_Status_Dodaj_Opis_Debug("#S      szukam po tylko po nip-e...", False, "", False)
                                            xpodmiot = Module_OPT.JK_OPT_Sesja.CreateObject("CDN.Kontrahenci").Item(" Knt_Nip = '" & IIf(m.Platnik.Nip = "", "Pusta wartość", Replace(m.Platnik.Nip, "'", "''")) & "' ")
                                        Catch ex_3 As Exception


                                            Try
                                                JK_Bibliotekax_4.Module_Form_Status.Form_Status_Dodaj_Opis_Debug("#S      szukam po kodzie kontrahenta...", False, "", False)
                                                xpodmiot = Module_OPT.JK_OPT_Sesja.CreateObject("CDN.Kontrahenci").Item(" Knt_Kod = '" & Replace(m.Platnik.Kod, "'", "''") & "'  ")
                                            Catch ex_5 As Exception
                                                ' Fallback when every lookup has failed. With
                                                ' RadioButton_Nieokreslony checked, the contractor
                                                ' with Knt_KntID 1 is used. Otherwise a new
                                                ' contractor is created from Platnik, but only when
                                                ' Nip_Pelny is not empty; otherwise ID 1 is used
                                                ' again.
                                                If RadioButton_Nieokreslony.Checked = True Then
                                                    xpodmiot = Module_OPT.JK_OPT_Sesja.CreateObject("CDN.Kontrahenci").Item(" Knt_KntID = 1 ")
                                                Else
                                                    If m.Platnik.Nip_Pelny <> "" Then
                                                        xpodmiot = JK_Bibliotekax_4.JK_Module_Optima.JK_OPT_Dodaj_KNT(Module_OPT.JK_OPT_Login, Module_OPT.JK_OPT_Sesja, m.Platnik, False, True)
                                                    Else
                                                        xpodmiot = Module_OPT.JK_OPT_Sesja.CreateObject("CDN.Kontrahenci").Item(" Knt_KntID = 1 ")
                                                    End If
                                                End If
                                            End Try
                                        End Try
                                    End Try
                                End Try
                            Else
                                ' With CheckBox1 unchecked, the only lookup is by Kod, followed by
                                ' the same fallback rules.
                                Try
                                    xpodmiot = Module_OPT.JK_OPT_Sesja.CreateObject("CDN.Kontrahenci").Item(" Knt_Kod = '" & Replace(m.Platnik.Kod, "'", "''") & "' ")

                                Catch ex_4 As Exception
                                    If RadioButton_Nieokreslony.Checked = True Then
                                        xpodmiot = Module_OPT.JK_OPT_Sesja.CreateObject("CDN.Kontrahenci").Item(" Knt_KntID = 1 ")
                                    Else
                                        If m.Platnik.Nip_Pelny <> "" Then
                                            xpodmiot = JK_Bibliotekax_4.JK_Module_Optima.JK_OPT_Dodaj_KNT(Module_OPT.JK_OPT_Login, Module_OPT.JK_OPT_Sesja, m.Platnik, False, True)
                                        Else
                                            xpodmiot = Module_OPT.JK_OPT_Sesja.CreateObject("CDN.Kontrahenci").Item(" Knt_KntID = 1 ")
                                        End If
                                    End If
                                End Try
                            End If

                            JK_Bibliotekax_4.Module_Form_Status.Form_Status_Dodaj_Opis_Debug("#S      Ustawiono kontrahenta(1).", False, "", False)
                            ' Both the type and the object are taken from the resolved contractor.
                            ' If JK_OPT_Dodaj_KNT or Item throws here, the outer Catch logs the
                            ' whole document.
                            .PodmiotTyp = xpodmiot.PodmiotTyp
                            .Podmiot = xpodmiot
                            JK_Bibliotekax_4.Module_Form_Status.Form_Status_Dodaj_Opis_Debug("#S      Ustawiono kontrahenta(2).", False, "", False)




                            ' Appending "" turns a Nothing number into an empty string.
                            .NumerPelnyPrw = m.NumerPelny & ""


                            ' Every document uses the same warehouse from _Magazyn_Z. If the
                            ' symbol is not found, Item throws and the document is skipped by the
                            ' outer Catch.
                            .MagazynZrodlowy = Module_OPT.JK_OPT_Sesja.CreateObject("CDN.Magazyny").item("Mag_Symbol='" & Replace(_Magazyn_Z, "'", "''") & "'")
                            ' Subiekt_EPP parses Data_Dokumentu and Data_Operacji from the same
                            ' header field, so the document date and the sale date are always
                            ' equal.
                            .DataDok = m.Data_Dokumentu
                            .DataSprzedazy = m.Data_Operacji
                            .DataWys = m.Data_Wystawienia


                            JK_Bibliotekax_4.Module_JK_Funkcje.oo()
                            JK_Bibliotekax_4.Module_Form_Status.Form_Status_Dodaj_Opis_Debug("#S     dodaję pozycje...", False, "", False)

                            ' One Towary collection from the document's session serves all product
                            ' lookups for this document.
                            Dim T As CDNTwrb1.Towary = Module_OPT.JK_OPT_Sesja.CreateObject("CDN.Towary")
                            For Each p In m.Pozycje

                                ' The element is added before the product is resolved. If both
                                ' lookup and creation fail, the element stays without a product
                                ' and the document is withheld from saving, as it is when an
                                ' exception reaches the outer Catch.
                                Dim el As CDNHlmn.ElementHaMagClass = .Elementy.AddNew
                                Try
                                    Dim xTowar As CDNTwrb1.Towar
                                    Try
                                        ' Looks the product up by its trimmed code. Any exception,
                                        ' including not found, leads to creating the product in
                                        ' the Catch below.
                                        xTowar = T.Item(" Twr_Kod = '" & Replace(p.KodTowaru.Trim, "'", "''") & "'")

                                        JK_Bibliotekax_4.Module_Form_Status.Form_Status_Dodaj_Opis("                          dodaję pozycję (nazwa): " & p.Nazwa & " ilość: " & p.Ilosc & " cena: " & p.CenaWWD, False, "", False, False)

                                        el.TowarKod = xTowar.Kod
                                        el.Ilosc = p.Ilosc
                                        el.CenaT = p.CenaWWD


                                        ' TowarNazwa is read after TowarKod is set. The comparison
                                        ' ignores case and surrounding spaces, so "Kawa " and
                                        ' "KAWA" count as equal. Because of OrElse, the question
                                        ' dialog is shown only when automatic replacement is off.
                                        If el.TowarNazwa.Trim.ToUpper <> p.Nazwa.Trim.ToUpper Then
                                            If Czy_Zamieniac = True OrElse JK_Bibliotekax_4.Module_Komunikat.JK_Komunikat(_Tlo.Blad, _Ikona.Pytanie, "", "|Towar ma inną nazwę niż w Optimie!||W Optimie (" & xTowar.Kod.Trim & "): " & xTowar.Nazwa.Trim & "||Na fakturze (" & p.KodTowaru.Trim & "): " & p.Nazwa.Trim & "||Czy zamienić nazwę?", "Zamień", _Button_Ikona.Brak, "Nie zamieniaj", _Button_Ikona.Brak, True, -1, Windows.Forms.DialogResult.OK, -1, "", _Button_Ikona.Brak, Nothing) = JK_Bibliotekax_4.Module_Komunikat.JK_Komunikat_DialogResult_Enum.Tak Then
                                                el.UstawNazweTowaru(p.Nazwa)
                                                JK_Bibliotekax_4.Module_Form_Status.Form_Status_Dodaj_Opis("#SUstawiono nazwę: " & p.Nazwa.Trim, False, "", False, False)
                                            End If

                                        End If

                                    Catch ex As Exception
                                        JK_Bibliotekax_4.Module_Form_Status.Form_Status_Dodaj_Opis("#CBłąd: dodanie towaru: " & ex.Message, False, "", False, False)

                                        JK_Bibliotekax_4.Module_Form_Status.Form_Status_Dodaj_Opis("#P        Nie znalazłem kodu towaru: " & p.KodTowaru & " , zakładam nowy...", False, "", False, False)

                                        Try
                                            ' The new product is saved at once in a separate
                                            ' session. It therefore remains even if this document
                                            ' is later withheld. The element then refers to it
                                            ' only by code in the document's session.
                                            Dim nt As Object = Module_OPT.JK_OPT_Login.CreateSession

                                            Dim xTowary As CDNTwrb1.Towary = nt.CreateObject("CDN.Towary")
                                            Dim newTowar As CDNTwrb1.Towar = xTowary.AddNew()
                                            newTowar.Kod = p.KodTowaru.Trim
                                            newTowar.Nazwa = p.Nazwa.Trim

                                            newTowar.Stawka = p.StawkaVAT
                                            newTowar.StawkaZak = p.StawkaVAT
                                            newTowar.Flaga = p.StawkaVAT_FLAGA
                                            newTowar.FlagaZak = p.StawkaVAT_FLAGA
                                            newTowar.Produkt = 0
                                            newTowar.Typ = 1
                                            newTowar.UstawEAN(p.EAN)
                                            newTowar.JM = p.JM

                                            nt.Save()

                                            el.TowarKod = newTowar.Kod
                                            el.Ilosc = p.Ilosc
                                            el.CenaT = p.CenaWWD

                                        Catch ex_6 As Exception
                                            JK_Bibliotekax_4.Module_Form_Status.Form_Status_Dodaj_Opis("#PBłąd! zakładania towaru: " & p.KodTowaru & " => " & ex_6.Message, False, "", False, False)
                                            Czy_Zapisac_Dokument = False
                                        End Try
                                    End Try
                                    ' The rate and flag from the parsed line override the
                                    ' product's own values. They are set even when creating the
                                    ' product failed.
                                    el.Stawka = p.StawkaVAT
                                    el.Flaga = p.StawkaVAT_FLAGA

                                    JK_Bibliotekax_4.Module_JK_Funkcje.oo()
                                Catch ex As Exception
                                    JK_Bibliotekax_4.JK_Module1._Bledy_Obsluga_Komunikatow_Catch("#CBłąd!: ", ex, _Tlo.Blad, _Ikona.Error)
                                    Czy_Zapisac_Dokument = False
                                End Try
                            Next
                            JK_Bibliotekax_4.Module_JK_Funkcje.oo()
                            ' Saving the session commits the document together with every element
                            ' added above.
                            If Czy_Zapisac_Dokument = True Then Module_OPT.JK_OPT_Sesja.Save()
                            JK_Bibliotekax_4.Module_Form_Status.Form_Status_Dodaj_Opis_Debug("reduktor pamięci...", False, "", False)

                            JK_Bibliotekax_4.JK_Reduktor_Pamieci.JK_Redukuj_Pamiec()
                            JK_Bibliotekax_4.Module_Form_Status.Form_Status_Dodaj_Opis_Debug("po reduktor pamięci.", False, "", False)
                            JK_Bibliotekax_4.Module_JK_Funkcje.oo()
                        End With
                    Catch ex As Exception

                        ' Includes the inner exception's message when there is one, because COM
                        ' errors often carry the useful text there.
                        If Not IsNothing(ex.InnerException) Then
                            JK_Bibliotekax_4.Module_Form_Status.Form_Status_Dodaj_Opis("#CBłąd generowania dokumentu! " & vbNewLine & ex.Message & vbNewLine & ex.InnerException.Message & vbNewLine & m.NumerPelny, False, "", False, False)
                        Else
                            JK_Bibliotekax_4.Module_Form_Status.Form_Status_Dodaj_Opis("#CBłąd generowania dokumentu! " & vbNewLine & ex.Message & vbNewLine & m.NumerPelny, False, "", False, False)
                        End If
                    End Try
                    ' The demo limit counts attempted documents, failed ones included, and is
                    ' checked after each one. With 15 documents, the loop stops after the tenth.
                    If nr_Dok_Licz >= 10 And JK_Bibliotekax_4.Module_JK_Licencja._Czy_Wersja_Demo = True Then
                        JK_Bibliotekax_4.Module_Form_Status.Form_Status_Dodaj_Opis("#CWersja DEMO przenosi max 10 dokumentów!", False, "", False, False)
                        Exit For
                    End If
                Catch ex As Exception
                    JK_Bibliotekax_4.Module_Form_Status.Form_Status_Dodaj_Opis("#CBłąd! => " & m.NumerPelny & " => " & ex.Message, False, "", False, False)
                End Try
            Next
            ' Logs out once, after all documents have been processed.
            JK_Bibliotekax_4.JK_Module_Optima.Wylogowanie(Nothing, False)
            My.Application.DoEvents()
        End If


        TSL_Status.Visible = True
        TSL_Status.Text = ""
    End Sub

    Private Podaj_Kod_Towaru_Ostatnia_Podana_Wartosc As String = ""
    ''' <summary>
    ''' Shows an input dialog prefilled with the last accepted code. It returns the entered text on
    ''' OK and "" otherwise. A cancelled dialog leaves the remembered value unchanged.
    ''' </summary>
    Private Function Podaj_Kod_Towaru(_tekst As String) As String
        Dim F As New JK_Bibliotekax_4.JK_Form_Wprowadz
        F.TopMost = True
        F.TextBox.Text = Podaj_Kod_Towaru_Ostatnia_Podana_Wartosc
        F.Label.Text = "Podaj kod towaru w Optimie" & vbNewLine & "dla " & _tekst
        F.Width = F.Label.Width + 50
        F.Height = F.Height + 25
        F.SS_Gorny.Visible = True
        F.Refresh()
        If F.ShowDialog() = Windows.Forms.DialogResult.OK Then
            Podaj_Kod_Towaru_Ostatnia_Podana_Wartosc = F.TextBox.Text
            Return F.TextBox.Text
        Else
            Return ""
        End If
    End Function

#End Region

    Private Sub Button_Wczytaj_Click(sender As System.Object, e As System.EventArgs) Handles Button_Wczytaj.Click
        ' Clearing pDokumenty_HA first means a cancelled or failed read leaves no stale documents.
        ' Button_Zapisz is enabled only after a successful parse.
        pDokumenty_HA = Nothing
        Wczytaj_PLIK()
    End Sub

    Private Sub Button_Zapisz_Click(sender As System.Object, e As System.EventArgs) Handles Button_Zapisz.Click
        Zapisz_PLIK()
    End Sub


    Private Sub Zapisz_PLIK()
        ' The button is disabled for the import. Dodaj_HA runs only when the login returns True.
        Button_Zapisz.Enabled = False
        If JK_Bibliotekax_4.JK_Module_Optima.JK_CDN_Logowanie_OPT("KB;KP", ComboBox_Bazy_Wielofirmowosc, New CDNBase.Application, Module_OPT.JK_OPT_Login, False, Nothing, False) = True Then Dodaj_HA()

    End Sub

#Region "Wczytywanie danych z plików"
    ''' <summary>
    ''' Reads the chosen EPP file into one string and passes it to Subiekt_EPP, then shows the
    ''' document count on Button_Zapisz. Errors are reported in a message and the button stays
    ''' disabled.
    ''' </summary>
    Private Sub Wczytaj_PLIK()
        Button_Zapisz.Text = "Rozpocznij import"
        _DataTable = New DataTable
        Button_Zapisz.Enabled = False
        OpenFileDialog1.Filter = "Plik EPP|*.epp"
        ' FileName is preset to "*.epp" so that, after the dialog, an unchanged name means the
        ' user cancelled.
        OpenFileDialog1.FileName = "*.epp"
        OpenFileDialog1.ShowDialog()
        Me.Refresh()

        tbl_Faktury = New ArrayList


        JK_Bibliotekax_4.Module_JK_Funkcje.oo()

        If OpenFileDialog1.FileName <> "*.epp" Then
            JK_Progres_Pokaz_Center_Form(Me, JK_Progres)
            Try
                ' 1250
                Dim kodowanie As System.Text.Encoding = System.Text.Encoding.GetEncoding("Windows-1250")
                Dim plik_txt As String = ""
                Using MyReader As New Microsoft.VisualBasic.FileIO.TextFieldParser(OpenFileDialog1.FileName, kodowanie)

                    MyReader.TextFieldType = FileIO.FieldType.Delimited
                    MyReader.Delimiters = New String() {","}
                    ' Commas split fields and quoted fields may contain commas, because
                    ' HasFieldsEnclosedInQuotes is set.
                    MyReader.CommentTokens = New String() {""}
                    MyReader.HasFieldsEnclosedInQuotes = True
                    Dim Licznik As Integer = 0
                    Dim currentRow As String()
                    While Not MyReader.EndOfData

                        Try
                            currentRow = MyReader.ReadFields()
                            ' Fields are rejoined with "^", carriage returns inside fields are
                            ' dropped and line feeds become spaces. Each record becomes one line
                            ' ending in CrLf. For example, FS,"A, B",12 becomes FS^A, B^12. This
                            ' lets Subiekt_EPP split on "^" without quoted commas getting in the
                            ' way.
                            plik_txt &= Join(currentRow, "^").Replace(vbCr, "").Replace(vbLf, " ") & vbCrLf
                        Catch ex As Microsoft.VisualBasic.FileIO.MalformedLineException
                            ' A malformed record is reported and skipped, and reading continues
                            ' with the next one.
                            MsgBox("Line " & ex.Message & " is invalid.  Skipping")
                        End Try
                        Licznik += 1
                        ' Yields to the message loop every 250 records so the window keeps
                        ' repainting during long reads.
                        If Licznik >= 250 Then
                            Application.DoEvents()
                            Licznik = 0
                        End If
                    End While
                End Using
                plik_txt = plik_txt.Replace(vbCr & vbCr & vbLf, " ")
                Subiekt_EPP(plik_txt)

                Button_Zapisz.Text = "Rozpocznij import, liczba dokumentów: " & pDokumenty_HA.Lenght()
                Button_Zapisz.Refresh()
                Button_Zapisz.Enabled = True
                My.Application.DoEvents()
            Catch ex As Exception
                JK_Progres_Ukryj(JK_Progres)
                JK_Bibliotekax_4.Module_Komunikat.JK_Komunikat(_Tlo.Blad, _Ikona.Error, "Błąd", ex.Message, "", _Button_Ikona.OK, "", _Button_Ikona.Brak, True, -1, Windows.Forms.DialogResult.OK, -1, "", _Button_Ikona.Brak, Nothing)
                Button_Zapisz.Text = "Rozpocznij import"
            End Try
            Try
                ' Removes a temporary file named after the chosen file with "_tmp" appended, if
                ' one exists. Errors are ignored.
                If IO.File.Exists(System.IO.Path.GetTempPath() & OpenFileDialog1.SafeFileName & "_tmp") = True Then
                    IO.File.Delete(System.IO.Path.GetTempPath() & OpenFileDialog1.SafeFileName & "_tmp")
                End If
            Catch ex As Exception
            End Try

            JK_Progres_Ukryj(JK_Progres)
        End If

        JK_Bibliotekax_4.JK_Reduktor_Pamieci.JK_Redukuj_Pamiec()
    End Sub

    ''' <summary>
    ''' Splits the text on "[NAGLOWEK]" into sections and makes two passes over them. The first pass
    ''' builds a product table from the TOWARY section. The second builds a document from each
    ''' section whose symbol is in _Rozchodowe. Element 0, the text before the first marker,
    ''' supplies the warehouse. Any error not caught below shows a structure-error message and ends
    ''' the application.
    ''' </summary>
    Public Sub Subiekt_EPP(dok As String)
        JK_Progres.Label.Text = "Wczytywanie danych..."
        System.Windows.Forms.Application.DoEvents()
        Try
            Dim _Dokumnety_do_odczytania As New ArrayList
            _Dokumnety_do_odczytania.AddRange(_Rozchodowe)
            Dim _Linie() As String = dok.Split(New String() {"[NAGLOWEK]"}, StringSplitOptions.None)
            Dim Plik_Towarow As New JK_Bibliotekax_4.JK_Struktury.Towary_Class

            For n = 1 To _Linie.Length - 1
                Dim o As String = _Linie(n).Trim
                ' The first line of the section, trimmed and uppercased, names its kind.
                If o.Split(vbCrLf)(0).Trim.ToUpper = "TOWARY" Then
                    ' Content starts just after the "[ZAWARTOSC]" marker.
                    Dim startcontent As Integer = InStr(o, "[ZAWARTOSC]") + "[ZAWARTOSC]".Length
                    Dim lp As String = Mid(o, startcontent)
                    Dim rows As New ArrayList
                    rows.AddRange(lp.Split(vbCrLf))

                    ' Rows shorter than 30 characters after trimming are dropped. The loop runs
                    ' backwards so RemoveAt never shifts rows that have not yet been checked.
                    For k = (rows.Count - 1) To 0 Step -1
                        If rows.Item(k).Trim.Length < 30 Then rows.RemoveAt(k)
                    Next

                    For Each row As String In rows
                        Dim col As String() = row.Split("^")

                        Dim towar As New JK_Bibliotekax_4.JK_Struktury.Towary_Class.Towar_Class


                        Try
                            ' A first field equal to 1 marks a goods item and any other number
                            ' marks a service. A value that cannot be compared throws, and that
                            ' product is skipped.
                            If col(0) = 1 Then
                                towar.TwrTyp = JK_Bibliotekax_4.JK_Struktury.Towary_Class.Towar_TwrTyp.Towar
                            Else
                                towar.TwrTyp = JK_Bibliotekax_4.JK_Struktury.Towary_Class.Towar_TwrTyp.Usługa
                            End If

                            towar.EAN = col(3).Trim

                            towar.JM = JK_Bibliotekax_4.JK_Form_Mapowanie_Module.Oddaj_Mapowanie_JM(col(9).Trim, "szt", "Mapowanie JM <PCE^SZT#L^LITR#L.^LITR>", "PCE^SZT#L^LITR#L.^LITR", False)


                            towar.KodTowaru = col(1).Trim
                            towar.Nazwa = col(4).Trim
                            towar.NrKatalogowy = col(2).Trim
                            towar.Opis = col(5).Trim
                            towar.PKWIU = col(8).Trim


                            ' Column 11 holds the rate. For a value of 0 or more, the dot becomes
                            ' a comma, so "23.00" becomes "23,00", with flag VAT. A value of -1
                            ' gives BrakVAT, and -2 to -5 give ZW, in each case with rate 0. Any
                            ' other negative value shows columns 10 and 11 in a message box, and
                            ' the product is still added with its default rate.
                            If col(11).Trim >= 0 Then
                                towar.StawkaVAT = col(11).Trim.Replace(".", ",")
                                towar.StawkaVAT_FLAGA = JK_Bibliotekax_4.JK_Struktury.StawkaVAT_Flaga_Enum.VAT
                            ElseIf col(11).Trim = -1 Then
                                towar.StawkaVAT = 0
                                towar.StawkaVAT_FLAGA = JK_Bibliotekax_4.JK_Struktury.StawkaVAT_Flaga_Enum.BrakVAT
                            ElseIf col(11).Trim = -2 Then
                                towar.StawkaVAT = 0
                                towar.StawkaVAT_FLAGA = JK_Bibliotekax_4.JK_Struktury.StawkaVAT_Flaga_Enum.ZW
                            ElseIf col(11).Trim = -3 Then
                                towar.StawkaVAT = 0
                                towar.StawkaVAT_FLAGA = JK_Bibliotekax_4.JK_Struktury.StawkaVAT_Flaga_Enum.ZW
                            ElseIf col(11).Trim = -4 Then
                                towar.StawkaVAT = 0
                                towar.StawkaVAT_FLAGA = JK_Bibliotekax_4.JK_Struktury.StawkaVAT_Flaga_Enum.ZW
                            ElseIf col(11).Trim = -5 Then
                                towar.StawkaVAT = 0
                                towar.StawkaVAT_FLAGA = JK_Bibliotekax_4.JK_Struktury.StawkaVAT_Flaga_Enum.ZW
                            Else
                                JK_Bibliotekax_4.Module_JK_Funkcje.oo()
                                MsgBox(col(10).Trim & "   " & col(11).Trim)
                            End If
                        Catch ex As Exception
                            JK_Bibliotekax_4.Module_JK_Funkcje.oo()
                            Continue For

                        End Try
                        ' A product whose column failed to parse is not added, so the lines
                        ' that name it take unit and rate from the line itself.
                        Plik_Towarow.DodajTowar(towar)
                    Next
                    Application.DoEvents()
                    ' Only the first TOWARY section is read; any later one is ignored.
                    Exit For
                End If
            Next

            JK_Bibliotekax_4.Module_JK_Funkcje.oo()


            ' The second line of the text before the first marker holds the file header. Its field
            ' 11, with quotes removed, is the warehouse symbol.
            Dim naglowki() As String = _Linie(0).Split(vbCrLf)

            Dim naglowkov1() As String = naglowki(1).Split("^")

            _Magazyn_Z = naglowkov1(11).Trim.Replace(Chr(34), "").Trim



            pDokumenty_HA = New JK_Bibliotekax_4.JK_Struktury.Dokumenty_HA_Class


            For n As Integer = 1 To _Linie.Length - 1
                Dim _bb As String = _Linie(n)
                ' The section's first "^" field, trimmed and uppercased, must appear in the list.
                ' For example, a section starting FS^… matches the entry "FS".
                If _Dokumnety_do_odczytania.IndexOf(_bb.Split("^")(0).Trim.ToUpper) > -1 Then


                    Dim koniecNaglowka As Integer = InStr(_bb, "[ZAWARTOSC]")
                    ' Only the text before the content marker is split into header fields. The
                    ' indexes below refer to positions in that header.
                    Dim Naglo() As String = Mid(_bb, 1, koniecNaglowka).Trim.Split("^")

                    Dim p_dokument As New JK_Bibliotekax_4.JK_Struktury.Dokument_HA_Class
                    ' A failing header field ends this Try and leaves the later fields at their
                    ' defaults. Before the number is set (payer, dates, number) it is a structure
                    ' error of the file; after it, the document and its lines are still added below.
                    Try
                        p_dokument.Typ_Dokumentu = Naglo(0).Trim
                        p_dokument.Platnik.Kod = Naglo(11).Trim
                        p_dokument.Platnik.NIP_rozbij_na_NIP_i_kraj(Naglo(17).Trim.Replace(Chr(34), "").Trim)
                        p_dokument.Platnik.Nazwa_rozbij_na_123(Naglo(12).Trim.Replace(Chr(34), "").Trim)
                        p_dokument.Platnik.Adres.Ulica = Naglo(16).Trim.Replace(Chr(34), "").Trim
                        p_dokument.Platnik.Adres.KodPocztowy = Naglo(15).Trim.Replace(Chr(34), "").Trim
                        p_dokument.Platnik.Adres.Miasto = Naglo(14).Trim.Replace(Chr(34), "").Trim
                        p_dokument.Platnik.Adres.Kraj = Naglo(59).Trim.Replace(Chr(34), "").Trim
                        ' Dates arrive as eight digits, YYYYMMDD, and are rebuilt as YYYY-MM-DD
                        ' before CDate. A shorter or non-numeric value throws and ends the header
                        ' Try.
                        p_dokument.Data_Dokumentu = CDate(Mid(Naglo(22).Trim, 1, 4) & "-" & Mid(Naglo(22).Trim, 5, 2) & "-" & Mid(Naglo(22).Trim, 7, 2))
                        p_dokument.Data_Operacji = CDate(Mid(Naglo(22).Trim, 1, 4) & "-" & Mid(Naglo(22).Trim, 5, 2) & "-" & Mid(Naglo(22).Trim, 7, 2))
                        p_dokument.Data_Wystawienia = CDate(Mid(Naglo(21).Trim, 1, 4) & "-" & Mid(Naglo(21).Trim, 5, 2) & "-" & Mid(Naglo(21).Trim, 7, 2))
                        p_dokument.DDf_Symbol = Naglo(0).Trim
                        p_dokument.FormaPlat = JK_Bibliotekax_4.JK_Form_Mapowanie_Module.Oddaj_Mapowanie_Formy_Platnosci(Naglo(33).Trim, "przelew", "Mapowanie form platności <Kasa^gotówka#Bank^przelew>", "Kasa^gotówka#Bank^przelew", False)
                        ' NumerPelny is the section symbol, a space, then header field 6. For
                        ' example, "FS" and "12/2" give "FS 12/2".
                        p_dokument.NumerPelny = Naglo(0).Trim & " " & Naglo(6).Trim
                        ' Totals have their decimal dot replaced with a comma before assignment.
                        p_dokument.RazemBrutto = Naglo(29).Trim.Replace(".", ",")
                        p_dokument.RazemNetto = Naglo(27).Trim.Replace(".", ",")
                        p_dokument.RazemVAT = Naglo(28).Trim.Replace(".", ",")
                        p_dokument.Termin = CDate(Mid(Naglo(34).Trim, 1, 4) & "-" & Mid(Naglo(34).Trim, 5, 2) & "-" & Mid(Naglo(34).Trim, 7, 2))
                        p_dokument.Waluta = Naglo(46).Trim


                    Catch ex As Exception
                        JK_Bibliotekax_4.Module_JK_Funkcje.oo()
                        If IsNothing(p_dokument.NumerPelny) Then Throw
                    End Try

                    Dim startcontent As Integer = InStr(_bb, "[ZAWARTOSC]")
                    Dim lp As String = Mid(_bb, startcontent)
                    Dim rows As New ArrayList
                    rows.AddRange(lp.Split(vbCrLf))

                    For k = (rows.Count - 1) To 0 Step -1
                        If rows.Item(k).Trim.Length < 30 Then rows.RemoveAt(k)
                    Next


                    For Each row As String In rows
                        Dim col As String() = row.Split("^")
                        Dim pozycja As New JK_Bibliotekax_4.JK_Struktury.Dokument_HA_Class.Pozycja_HA
                        Try
                            ' Looks up the line's code, column 2, in the product table. When the
                            ' result has no KodTowaru, the unit, code and rate come from the line
                            ' itself. The code then also serves as the name, and the VAT flag
                            ' keeps its default.
                            Dim _towar As JK_Bibliotekax_4.JK_Struktury.Towary_Class.Towar_Class = Plik_Towarow.OddajTowar_KOD(col(2).Trim)

                            ' Price comes from column 13 and quantity from column 10, each with
                            ' the dot replaced by a comma.
                            pozycja.CenaWWD = col(13).Trim.Replace(".", ",")
                            pozycja.EAN = _towar.EAN
                            pozycja.Ilosc = col(10).Trim.Replace(".", ",")

                            If Not IsNothing(_towar.KodTowaru) Then
                                pozycja.JM = JK_Bibliotekax_4.JK_Form_Mapowanie_Module.Oddaj_Mapowanie_JM(_towar.JM & "", "szt", "Mapowanie JM <PCE^SZT#L^LITR#L.^LITR>", "PCE^SZT#L^LITR#L.^LITR", False)
                                pozycja.KodTowaru = _towar.KodTowaru
                                pozycja.Nazwa = _towar.Nazwa
                                pozycja.StawkaVAT = _towar.StawkaVAT
                                pozycja.StawkaVAT_FLAGA = _towar.StawkaVAT_FLAGA
                            Else
                                pozycja.JM = JK_Bibliotekax_4.JK_Form_Mapowanie_Module.Oddaj_Mapowanie_JM(col(9).Trim, "szt", "Mapowanie JM <PCE^SZT#L^LITR#L.^LITR>", "PCE^SZT#L^LITR#L.^LITR", False)
                                pozycja.KodTowaru = col(2).Trim
                                pozycja.Nazwa = col(2).Trim
                                pozycja.StawkaVAT = col(15).Trim.Replace(".", ",")
                            End If
                            pozycja.NrKatalogowy = _towar.NrKatalogowy
                            ' The description is column 21, a line break, then column 20, trimmed
                            ' as a whole, so two empty columns give "".
                            pozycja.Opis = (col(21).Trim & vbCrLf & col(20).Trim).Trim
                        Catch ex As Exception
                            JK_Bibliotekax_4.Module_JK_Funkcje.oo()
                        End Try
                        p_dokument.DodajPozycje(pozycja)
                    Next
                    pDokumenty_HA.AddNew(p_dokument)
                    Application.DoEvents()
                End If
            Next

            JK_Bibliotekax_4.Module_JK_Funkcje.oo()
        Catch ex As Exception
            ' Hides the progress window and shows the error. End then terminates the application,
            ' so nothing parsed so far is kept.
            JK_Progres_Ukryj(JK_Progres)
            JK_Bibliotekax_4.Module_Komunikat.JK_Komunikat(_Tlo.Blad, _Ikona.Error, "Błąd struktury pliku", ex.Message, "", _Button_Ikona.OK, "", _Button_Ikona.Brak, True, -1, Windows.Forms.DialogResult.OK, -1, "", _Button_Ikona.Brak, Nothing)
            End
        End Try

    End Sub

#End Region

End Class
