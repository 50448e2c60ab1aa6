Public Module Module_Konfiguracja
    ''' <summary>
    ''' The options window: a row per additional parameter showing the value that Rejestr_Odczytaj gives, a
    ''' text box for the plain kind and radio buttons of its choices for Lista_radio. Zapisz writes each with
    ''' Rejestr_Zapisz; Anuluj leaves them as they were.
    ''' </summary>
    Public Class Form_Konfiguracja
        Inherits Form_Pusta

        ''' <summary>
        ''' The field of each parameter by its name: a TextBox, or a panel of RadioButtons.
        ''' </summary>
        Public ReadOnly Pola As New Dictionary(Of String, Control)

        Public Sub New()
            Text = "Opcje"
            Size = New Size(720, 320)
            StartPosition = FormStartPosition.CenterScreen
            Dim wiersze As New TableLayoutPanel With {.Dock = DockStyle.Top, .ColumnCount = 2, .AutoSize = True}
            For Each p In MyApp_Par_Dodatkowe.Parametry
                Dim wartosc = Rejestr_Odczytaj(p.Nazwa).ToString()
                Dim pole As Control
                If p.Typ = JK_Struktury.MyApp_Par_Dodatkowe_Class.Par_Dodatkowy.MyApp_Par_Dodatkowe_Enum_Typ_Elementow.Lista_radio Then
                    pole = New FlowLayoutPanel With {.AutoSize = True}
                    For Each w In p.Wartosci
                        pole.Controls.Add(New RadioButton With {.Text = w, .AutoSize = True, .Checked = (w = wartosc)})
                    Next
                Else
                    pole = New TextBox With {.Text = wartosc, .Width = 300}
                End If
                wiersze.Controls.Add(New Label With {.Text = p.Nazwa, .AutoSize = True, .Anchor = AnchorStyles.Left})
                wiersze.Controls.Add(pole)
                Pola.Add(p.Nazwa, pole)
            Next
            Dim zapisz As New Button With {.Text = "Zapisz", .DialogResult = DialogResult.OK}
            Dim anuluj As New Button With {.Text = "Anuluj", .DialogResult = DialogResult.Cancel}
            AddHandler zapisz.Click, AddressOf Zapisz_Click
            Dim przyciski As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .AutoSize = True, .FlowDirection = FlowDirection.RightToLeft}
            przyciski.Controls.AddRange({anuluj, zapisz})
            Controls.Add(wiersze)
            Controls.Add(przyciski)
            wiersze.BringToFront()
            AcceptButton = zapisz
            CancelButton = anuluj
        End Sub

        Private Sub Zapisz_Click(sender As Object, e As EventArgs)
            For Each pole In Pola
                Dim wybrany = pole.Value.Controls.OfType(Of RadioButton).FirstOrDefault(Function(r) r.Checked)
                If TypeOf pole.Value Is TextBox Then
                    Rejestr_Zapisz(pole.Key, pole.Value.Text)
                ElseIf wybrany IsNot Nothing Then
                    Rejestr_Zapisz(pole.Key, wybrany.Text)
                End If
            Next
        End Sub
    End Class
End Module
