Public Module JK_Funkcje_Graficzne
    Public Enum _Tlo
        Blad
    End Enum

    Public Enum _Ikona
        Pytanie
        [Error]
    End Enum

    Public Enum _Button_Ikona
        Brak
        OK
    End Enum

    ''' <summary>
    ''' Gives the buttons on the control and below it their hover look: flat, so that the border colour that
    ''' the designer set shows, while the mouse is over them.
    ''' </summary>
    Public Sub JK_Dodaj_Handler_MouseEnter_Leave(_Kontrolka As Control)
        For Each k As Control In _Kontrolka.Controls
            If TypeOf k Is Button Then
                Dim b As Button = k
                Dim styl = b.FlatStyle
                AddHandler b.MouseEnter, Sub() b.FlatStyle = FlatStyle.Flat
                AddHandler b.MouseLeave, Sub() b.FlatStyle = styl
            End If
            JK_Dodaj_Handler_MouseEnter_Leave(k)
        Next
    End Sub
End Module
