Public Module JK_Module_Optima
    ''' <summary>
    ''' The login made by JK_CDN_Logowanie_OPT, which Wylogowanie ends.
    ''' </summary>
    Private Zalogowany As CDNBase.Login

    ''' <summary>
    ''' Logs in to the company selected in the box and hands the login back through _Login; a refused login
    ''' is shown and gives False. The modules and further arguments are taken and not used.
    ''' </summary>
    Public Function JK_CDN_Logowanie_OPT(_Moduly As String, _Bazy As ComboBox, _Aplikacja As CDNBase.Application, ByRef _Login As CDNBase.Login, ParamArray _Opcje() As Object) As Boolean
        Try
            _Login = _Aplikacja.Login(_Bazy.Text)
            Zalogowany = _Login
            Return True
        Catch ex As Exception
            Module_Komunikat.JK_Komunikat(_Tlo.Blad, _Ikona.Error, "Błąd logowania", ex.Message, "", _Button_Ikona.OK)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Adds in the session a contractor made from the payer: code, the three name lines, country and NIP,
    ''' address. The session's Save writes it. The login and the further arguments are taken and not used.
    ''' </summary>
    Public Function JK_OPT_Dodaj_KNT(_Login As CDNBase.Login, _Sesja As CDNBase.AdoSession, _Platnik As JK_Struktury.Dokument_HA_Class.Platnik_HA, ParamArray _Opcje() As Object) As CDNHeal.Kontrahent
        Dim k As CDNHeal.Kontrahent = _Sesja.CreateObject("CDN.Kontrahenci").AddNew()
        k.Kod = _Platnik.Kod
        k.Nazwa1 = _Platnik.Nazwa1
        k.Nazwa2 = _Platnik.Nazwa2
        k.Nazwa3 = _Platnik.Nazwa3
        k.NipKraj = _Platnik.Nip_Kraj
        k.Nip = _Platnik.Nip
        k.Ulica = _Platnik.Adres.Ulica
        k.KodPocztowy = _Platnik.Adres.KodPocztowy
        k.Miasto = _Platnik.Adres.Miasto
        k.Kraj = _Platnik.Adres.Kraj
        Return k
    End Function

    ''' <summary>
    ''' Ends the login made by JK_CDN_Logowanie_OPT; the arguments are taken and not used.
    ''' </summary>
    Public Sub Wylogowanie(ParamArray _Opcje() As Object)
        Zalogowany?.Logout()
        Zalogowany = Nothing
    End Sub
End Module
