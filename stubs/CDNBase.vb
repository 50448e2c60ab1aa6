' Stand-in for the accounting system (a host program that is not rebuilt here): its COM objects as plain
' .NET classes over the PostgreSQL database of optima.sql, reached through the connection string Optima of
' the program's App.config. Only the members that the program and its library call.
Imports System.Configuration
Imports System.Data.Common

Namespace CDNBase
    Public Class Application
        ''' <summary>
        ''' Logs in to a company that the database lists in cdn.Bazy; any other company is refused.
        ''' </summary>
        Public Function Login(_Firma As String) As Login
            If AdoSession.Wybierz("SELECT Baz_BazID FROM cdn.Bazy WHERE Baz_Nazwa = @p0", _Firma).Rows.Count = 0 Then
                Throw New Exception("Firma """ & _Firma & """ nie istnieje.")
            End If
            Return New Login
        End Function
    End Class

    Public Class Login
        Private Zalogowany As Boolean = True

        Public Function CreateSession() As AdoSession
            If Not Zalogowany Then Throw New InvalidOperationException("Operator jest wylogowany.")
            Return New AdoSession
        End Function

        Public Sub Logout()
            Zalogowany = False
        End Sub
    End Class

    Public Class AdoSession
        ''' <summary>
        ''' What AddNew made in this session; only Save writes it to the database.
        ''' </summary>
        Friend Nowe As New List(Of Obiekt)

        Public Function CreateObject(_Nazwa As String) As Object
            Select Case _Nazwa
                Case "CDN.Kontrahenci" : Return New Kolekcja(Me, "cdn.Kontrahenci", GetType(CDNHeal.Kontrahent))
                Case "CDN.Magazyny" : Return New Kolekcja(Me, "cdn.Magazyny", GetType(CDNHlmn.Magazyn))
                Case "CDN.DokumentyHaMag" : Return New Kolekcja(Me, "cdn.DokumentyHaMag", GetType(CDNHlmn.DokumentHaMag))
                Case "CDN.Towary" : Return New CDNTwrb1.Towary(Me)
            End Select
            Throw New ArgumentException("Nieznany obiekt: " & _Nazwa)
        End Function

        ''' <summary>
        ''' Writes in one transaction what the session added, contractors and products before the
        ''' documents that point at them.
        ''' </summary>
        Public Sub Save()
            Using c = Polacz(), tx = c.BeginTransaction()
                For Each o In Nowe.OrderBy(Function(x) TypeOf x Is CDNHlmn.DokumentHaMag)
                    o.Zapisz(tx)
                Next
                tx.Commit()
            End Using
            Nowe.Clear()
        End Sub

        Private Shared Function Polacz() As DbConnection
            Dim cs = ConfigurationManager.ConnectionStrings("Optima")
            Dim c = DbProviderFactories.GetFactory(cs.ProviderName).CreateConnection()
            c.ConnectionString = cs.ConnectionString
            c.Open()
            Return c
        End Function

        ''' <summary>
        ''' A command whose values are the parameters @p0, @p1, ...
        ''' </summary>
        Private Shared Function Polecenie(c As DbConnection, sql As String, wartosci() As Object) As DbCommand
            Dim cmd = c.CreateCommand()
            cmd.CommandText = sql
            For i = 0 To wartosci.Length - 1
                Dim p = cmd.CreateParameter()
                p.ParameterName = "p" & i
                p.Value = If(wartosci(i), DBNull.Value)
                cmd.Parameters.Add(p)
            Next
            Return cmd
        End Function

        Friend Shared Function Wybierz(sql As String, ParamArray wartosci() As Object) As DataTable
            Using c = Polacz()
                Dim t As New DataTable
                t.Load(Polecenie(c, sql, wartosci).ExecuteReader())
                Return t
            End Using
        End Function

        ''' <summary>
        ''' Inserts the pairs of column and value into the table and gives the new row's key.
        ''' </summary>
        Friend Shared Function Wstaw(tx As DbTransaction, tabela As String, klucz As String, ParamArray pola() As Object) As Integer
            Dim kolumny As New List(Of String), wartosci As New List(Of Object)
            For i = 0 To pola.Length - 1 Step 2
                kolumny.Add(pola(i))
                wartosci.Add(pola(i + 1))
            Next
            Dim cmd = Polecenie(tx.Connection, "INSERT INTO " & tabela & " (" & String.Join(", ", kolumny) & ") VALUES (" &
                                String.Join(", ", kolumny.Select(Function(k, i) "@p" & i)) & ") RETURNING " & klucz, wartosci.ToArray())
            cmd.Transaction = tx
            Return CInt(cmd.ExecuteScalar())
        End Function
    End Class

    ''' <summary>
    ''' A table seen as a collection: Item reads the first row that the filter (SQL on the table) finds
    ''' and throws when there is none; AddNew makes an object that the session's Save writes.
    ''' </summary>
    Public Class Kolekcja
        Private ReadOnly Sesja As AdoSession, Tabela As String, Typ As Type

        Friend Sub New(_Sesja As AdoSession, _Tabela As String, _Typ As Type)
            Sesja = _Sesja
            Tabela = _Tabela
            Typ = _Typ
        End Sub

        Public Function Item(_Filtr As String) As Object
            Return Znajdz(_Filtr)
        End Function

        ''' <summary>
        ''' Item with the values of the filter as the parameters @p0, @p1, ...
        ''' </summary>
        Friend Function Znajdz(_Filtr As String, ParamArray wartosci() As Object) As Obiekt
            Dim t = AdoSession.Wybierz("SELECT * FROM " & Tabela & " WHERE " & _Filtr, wartosci)
            If t.Rows.Count = 0 Then Throw New Exception("Nie znaleziono w " & Tabela & ": " & _Filtr & " " & String.Join(", ", wartosci))
            Dim o As Obiekt = Activator.CreateInstance(Typ)
            o.Wczytaj(t.Rows(0))
            Return o
        End Function

        Public Function AddNew() As Object
            Dim o As Obiekt = Activator.CreateInstance(Typ)
            Sesja.Nowe.Add(o)
            Return o
        End Function
    End Class

    Public MustInherit Class Obiekt
        Public ID As Integer

        ''' <summary>
        ''' The first column of each table is its key.
        ''' </summary>
        Friend Overridable Sub Wczytaj(r As DataRow)
            ID = r(0)
        End Sub

        Friend Overridable Sub Zapisz(tx As DbTransaction)
            Throw New NotSupportedException(Me.GetType().Name & " nie jest dodawany przez program.")
        End Sub
    End Class
End Namespace
