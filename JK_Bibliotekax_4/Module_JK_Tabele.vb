Imports System.Configuration
Imports System.Data.Common

Public Module Module_JK_Tabele
    Public _Wspolpraca_Z_Optima As Boolean = False
    Public _Sprawdzac_Wersje As Boolean = False

    ''' <summary>
    ''' The program's connection to the database, opened by Ustal_Connection.
    ''' </summary>
    Public _Connection As DbConnection

    ''' <summary>
    ''' Opens the connection Optima of App.config through its provider; the form's Tag tells whether it
    ''' opened. A failure is shown when asked for. The modules and further arguments are taken and not used.
    ''' </summary>
    Public Sub Ustal_Connection(_Form As Form, _Pokaz_Blad As Boolean, ParamArray _Opcje() As Object)
        Try
            Dim cs = ConfigurationManager.ConnectionStrings("Optima")
            _Connection = DbProviderFactories.GetFactory(cs.ProviderName).CreateConnection()
            _Connection.ConnectionString = cs.ConnectionString
            _Connection.Open()
            _Form.Tag = True
        Catch ex As Exception
            If _Pokaz_Blad Then Module_Komunikat.JK_Komunikat(_Tlo.Blad, _Ikona.Error, "Błąd połączenia z bazą danych", ex.Message, "", _Button_Ikona.OK)
            _Form.Tag = False
        End Try
    End Sub

    ''' <summary>
    ''' SELECT of the columns from the table on the program's connection; the condition and the order are
    ''' SQL, left out when empty. The further arguments are taken and not used.
    ''' </summary>
    Public Function Tabela_Select(_Kolumny As String, _Tabela As String, _Warunek As String, _Sortowanie As String, ParamArray _Opcje() As Object) As DataTable
        Dim dane As New DataTable
        Using cmd = _Connection.CreateCommand()
            cmd.CommandText = "SELECT " & _Kolumny & " FROM " & _Tabela & If(_Warunek = "", "", " WHERE " & _Warunek) & If(_Sortowanie = "", "", " ORDER BY " & _Sortowanie)
            dane.Load(cmd.ExecuteReader())
        End Using
        Return dane
    End Function
End Module
