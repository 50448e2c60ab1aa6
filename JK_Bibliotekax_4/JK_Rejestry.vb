Imports Microsoft.Win32

''' <summary>
''' Values of the program under its own key in the registry; the further arguments of the callers are
''' taken and not used.
''' </summary>
Public Module JK_Rejestry
    Private ReadOnly Property Klucz As String
        Get
            Return "HKEY_CURRENT_USER\Software\JK\" & Application.ProductName
        End Get
    End Property

    Public Sub Rejestr_Zapisz(_Nazwa As String, _Wartosc As Object, ParamArray _Opcje() As Object)
        Registry.SetValue(Klucz, _Nazwa, _Wartosc)
    End Sub

    ''' <summary>
    ''' The value saved under the name; a name never written gives the default registered for it with
    ''' MyApp_Par_Dodatkowe.AddNew, else "".
    ''' </summary>
    Public Function Rejestr_Odczytaj(_Nazwa As String, ParamArray _Opcje() As Object) As Object
        Dim parametr = MyApp_Par_Dodatkowe.Oddaj(_Nazwa)
        Return If(Registry.GetValue(Klucz, _Nazwa, Nothing), If(parametr Is Nothing, "", parametr.Domyslna))
    End Function
End Module
