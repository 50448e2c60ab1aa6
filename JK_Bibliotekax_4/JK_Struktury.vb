Public Module JK_Struktury
    Public Enum StawkaVAT_Flaga_Enum
        VAT
        BrakVAT
        ZW
    End Enum

    ''' <summary>
    ''' The program's additional parameters: name, default, description, kind and choices.
    ''' </summary>
    Public Class MyApp_Par_Dodatkowe_Class
        Public ReadOnly Parametry As New List(Of Par_Dodatkowy)

        ''' <summary>
        ''' Registers the parameter, in place of one of the same name.
        ''' </summary>
        Public Sub AddNew(_Nazwa As String, _Domyslna As String, Optional _Opis As String = "",
                          Optional _Typ As Par_Dodatkowy.MyApp_Par_Dodatkowe_Enum_Typ_Elementow = Par_Dodatkowy.MyApp_Par_Dodatkowe_Enum_Typ_Elementow.Tekst,
                          Optional _Wartosci() As String = Nothing)
            Parametry.RemoveAll(Function(p) p.Nazwa = _Nazwa)
            Parametry.Add(New Par_Dodatkowy With {.Nazwa = _Nazwa, .Domyslna = _Domyslna, .Opis = _Opis, .Typ = _Typ, .Wartosci = _Wartosci})
        End Sub

        ''' <summary>
        ''' The parameter of that name, or Nothing.
        ''' </summary>
        Public Function Oddaj(_Nazwa As String) As Par_Dodatkowy
            Return Parametry.Find(Function(p) p.Nazwa = _Nazwa)
        End Function

        Public Class Par_Dodatkowy
            Public Enum MyApp_Par_Dodatkowe_Enum_Typ_Elementow
                Tekst
                Lista_radio
            End Enum

            Public Nazwa, Domyslna, Opis As String
            Public Typ As MyApp_Par_Dodatkowe_Enum_Typ_Elementow
            Public Wartosci() As String
        End Class
    End Class

    ''' <summary>
    ''' The product list of one file.
    ''' </summary>
    Public Class Towary_Class
        Public Enum Towar_TwrTyp
            Towar
            Usługa
        End Enum

        Public Class Towar_Class
            Public TwrTyp As Towar_TwrTyp
            Public KodTowaru, Nazwa, EAN, JM, NrKatalogowy, Opis, PKWIU As String
            Public StawkaVAT As Decimal
            Public StawkaVAT_FLAGA As StawkaVAT_Flaga_Enum
        End Class

        Private ReadOnly Towary As New List(Of Towar_Class)

        Public Sub DodajTowar(_Towar As Towar_Class)
            Towary.Add(_Towar)
        End Sub

        ''' <summary>
        ''' The product of that code, or an empty one whose KodTowaru is Nothing.
        ''' </summary>
        Public Function OddajTowar_KOD(_Kod As String) As Towar_Class
            Return If(Towary.Find(Function(t) t.KodTowaru = _Kod), New Towar_Class)
        End Function
    End Class

    ''' <summary>
    ''' The documents of one file.
    ''' </summary>
    Public Class Dokumenty_HA_Class
        Public ReadOnly Dokumenty_HA As New List(Of Dokument_HA_Class)

        Public Sub AddNew(_Dokument As Dokument_HA_Class)
            Dokumenty_HA.Add(_Dokument)
        End Sub

        ''' <summary>
        ''' The number of documents (the name stays as its callers write it).
        ''' </summary>
        Public Function Lenght() As Integer
            Return Dokumenty_HA.Count
        End Function
    End Class

    Public Class Dokument_HA_Class
        Public Typ_Dokumentu, DDf_Symbol, FormaPlat, NumerPelny, Waluta As String
        Public Data_Dokumentu, Data_Operacji, Data_Wystawienia, Termin As Date
        Public RazemNetto, RazemVAT, RazemBrutto As Decimal
        Public ReadOnly Platnik As New Platnik_HA
        Public ReadOnly Pozycje As New List(Of Pozycja_HA)

        Public Sub DodajPozycje(_Pozycja As Pozycja_HA)
            Pozycje.Add(_Pozycja)
        End Sub

        Public Class Pozycja_HA
            Public KodTowaru, Nazwa, EAN, JM, NrKatalogowy, Opis As String
            Public CenaWWD, Ilosc, StawkaVAT As Decimal
            Public StawkaVAT_FLAGA As StawkaVAT_Flaga_Enum
        End Class

        Public Class Platnik_HA
            Public Kod, Nazwa, Nazwa1, Nazwa2, Nazwa3, Nip, Nip_Kraj, Nip_Pelny As String
            Public ReadOnly Adres As New Adres_HA

            ''' <summary>
            ''' Keeps the text as Nip_Pelny and splits a leading two-letter country prefix into Nip_Kraj, the
            ''' rest into Nip; with no prefix Nip_Kraj is empty and Nip the whole.
            ''' </summary>
            Public Sub NIP_rozbij_na_NIP_i_kraj(_Nip As String)
                Nip_Pelny = _Nip
                If _Nip.Length > 2 AndAlso Char.IsLetter(_Nip(0)) AndAlso Char.IsLetter(_Nip(1)) Then
                    Nip_Kraj = _Nip.Substring(0, 2)
                    Nip = _Nip.Substring(2)
                Else
                    Nip_Kraj = ""
                    Nip = _Nip
                End If
            End Sub

            ''' <summary>
            ''' Keeps the whole name and splits it into the three name lines of 50 characters that a new
            ''' contractor takes.
            ''' </summary>
            Public Sub Nazwa_rozbij_na_123(_Nazwa As String)
                Nazwa = _Nazwa
                Nazwa1 = Mid(_Nazwa, 1, 50).Trim
                Nazwa2 = Mid(_Nazwa, 51, 50).Trim
                Nazwa3 = Mid(_Nazwa, 101, 50).Trim
            End Sub
        End Class

        Public Class Adres_HA
            Public Ulica, KodPocztowy, Miasto, Kraj As String
        End Class
    End Class
End Module
