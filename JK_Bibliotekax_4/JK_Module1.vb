Public Module JK_Module1
    ''' <summary>
    ''' The program's additional parameters, which the options window lets the user set.
    ''' </summary>
    Public MyApp_Par_Dodatkowe As New JK_Struktury.MyApp_Par_Dodatkowe_Class

    ''' <summary>
    ''' Adds the prefix and the exception's message to the status window; the further arguments (background,
    ''' icon) are taken and not used there.
    ''' </summary>
    Public Sub _Bledy_Obsluga_Komunikatow_Catch(_Prefiks As String, _Blad As Exception, ParamArray _Opcje() As Object)
        Module_Form_Status.Form_Status_Dodaj_Opis(_Prefiks & _Blad.Message)
    End Sub
End Module
