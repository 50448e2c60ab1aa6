' Stand-in for the accounting system (a host program that is not rebuilt here): the contractor, product,
' warehouse and warehouse document objects that the program sets, written by the session of CDNBase.vb.
Imports System.Data.Common
Imports CDNBase

Namespace CDNHeal
    Public Class Kontrahent
        Inherits Obiekt
        Public Kod, Nazwa1, Nazwa2, Nazwa3, NipKraj, Nip, Ulica, KodPocztowy, Miasto, Kraj As String

        ''' <summary>
        ''' The kind of subject that a document's Podmiot is: a contractor.
        ''' </summary>
        Public ReadOnly Property PodmiotTyp As Integer = 1

        Friend Overrides Sub Zapisz(tx As DbTransaction)
            ID = AdoSession.Wstaw(tx, "cdn.Kontrahenci", "Knt_KntID", "Knt_Kod", Kod, "Knt_Nazwa1", Nazwa1, "Knt_Nazwa2", Nazwa2,
                                  "Knt_Nazwa3", Nazwa3, "Knt_NipKraj", NipKraj & "", "Knt_Nip", Nip & "", "Knt_NipPelny", NipKraj & Nip,
                                  "Knt_Ulica", Ulica, "Knt_KodPocztowy", KodPocztowy, "Knt_Miasto", Miasto, "Knt_Kraj", Kraj)
        End Sub
    End Class
End Namespace

Namespace CDNTwrb1
    Public Class Towary
        Inherits Kolekcja

        Friend Sub New(_Sesja As AdoSession)
            MyBase.New(_Sesja, "cdn.Towary", GetType(Towar))
        End Sub
    End Class

    Public Class Towar
        Inherits Obiekt
        Public Kod, Nazwa, EAN, JM As String
        Public Stawka, StawkaZak As Decimal
        Public Flaga, FlagaZak, Produkt, Typ As Integer

        Public Sub UstawEAN(_EAN As String)
            EAN = _EAN
        End Sub

        Friend Overrides Sub Wczytaj(r As DataRow)
            MyBase.Wczytaj(r)
            Kod = r("Twr_Kod")
            Nazwa = r("Twr_Nazwa")
        End Sub

        Friend Overrides Sub Zapisz(tx As DbTransaction)
            ID = AdoSession.Wstaw(tx, "cdn.Towary", "Twr_TwrID", "Twr_Kod", Kod, "Twr_Nazwa", Nazwa, "Twr_Stawka", Stawka,
                                  "Twr_StawkaZak", StawkaZak, "Twr_Flaga", Flaga, "Twr_FlagaZak", FlagaZak, "Twr_Produkt", Produkt,
                                  "Twr_Typ", Typ, "Twr_EAN", EAN, "Twr_JM", JM)
        End Sub
    End Class
End Namespace

Namespace CDNHlmn
    Public Class Magazyn
        Inherits Obiekt
    End Class

    Public Class DokumentHaMag
        Inherits Obiekt
        Public Rodzaj, TypDokumentu, PodmiotTyp As Integer
        Public Podmiot As CDNHeal.Kontrahent
        Public MagazynZrodlowy As Magazyn
        Public NumerPelnyPrw As String
        Public DataDok, DataSprzedazy, DataWys As Date
        Public ReadOnly Elementy As New ElementyHaMag

        Friend Overrides Sub Zapisz(tx As DbTransaction)
            ID = AdoSession.Wstaw(tx, "cdn.DokumentyHaMag", "Dok_DokID", "Dok_Rodzaj", Rodzaj, "Dok_TypDokumentu", TypDokumentu,
                                  "Dok_PodmiotTyp", PodmiotTyp, "Dok_PodmiotID", Podmiot.ID, "Dok_NumerPelnyPrw", NumerPelnyPrw,
                                  "Dok_MagZrdID", MagazynZrodlowy.ID, "Dok_DataDok", DataDok, "Dok_DataSprzedazy", DataSprzedazy, "Dok_DataWys", DataWys)
            For Each el In Elementy
                AdoSession.Wstaw(tx, "cdn.ElementyHaMag", "Ele_EleID", "Ele_DokID", ID, "Ele_TwrID", el.Towar?.ID, "Ele_TowarNazwa", el.TowarNazwa,
                                 "Ele_Ilosc", el.Ilosc, "Ele_CenaT", el.CenaT, "Ele_Stawka", el.Stawka, "Ele_Flaga", el.Flaga)
            Next
        End Sub
    End Class

    Public Class ElementyHaMag
        Inherits List(Of ElementHaMagClass)

        Public Function AddNew() As ElementHaMagClass
            AddNew = New ElementHaMagClass
            Add(AddNew)
        End Function
    End Class

    Public Class ElementHaMagClass
        Friend Towar As CDNTwrb1.Towar
        Public TowarNazwa As String
        Public Ilosc, CenaT, Stawka As Decimal
        Public Flaga As Integer

        ''' <summary>
        ''' Setting the code takes that product from the database, and its name; an unknown code throws.
        ''' </summary>
        Public Property TowarKod As String
            Get
                Return Towar?.Kod
            End Get
            Set(value As String)
                Towar = New CDNTwrb1.Towary(Nothing).Znajdz("Twr_Kod = @p0", value)
                TowarNazwa = Towar.Nazwa
            End Set
        End Property

        Public Sub UstawNazweTowaru(_Nazwa As String)
            TowarNazwa = _Nazwa
        End Sub
    End Class
End Namespace
