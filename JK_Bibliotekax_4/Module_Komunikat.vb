Public Module Module_Komunikat
    Public Enum JK_Komunikat_DialogResult_Enum
        Tak
        Nie
        Anuluj
    End Enum

    ''' <summary>
    ''' The program's message box: "|" in the text breaks a line. Up to three buttons, each shown when it
    ''' has a text or an icon (an icon with no text shows its name, "OK"); the first gives Tak, the second
    ''' Nie, the third and closing the window Anuluj. A width or height above 0 sets the window's size, and
    ''' the button whose result (OK, No, Cancel) is _Domyslny answers Enter.
    ''' </summary>
    Public Function JK_Komunikat(_Tlo_ As _Tlo, _Ikona_ As _Ikona, _Tytul As String, _Tekst As String,
                                 _Przycisk1 As String, _Ikona1 As _Button_Ikona,
                                 Optional _Przycisk2 As String = "", Optional _Ikona2 As _Button_Ikona = _Button_Ikona.Brak,
                                 Optional _TopMost As Boolean = True, Optional _Szerokosc As Integer = -1,
                                 Optional _Domyslny As DialogResult = DialogResult.OK, Optional _Wysokosc As Integer = -1,
                                 Optional _Przycisk3 As String = "", Optional _Ikona3 As _Button_Ikona = _Button_Ikona.Brak,
                                 Optional _Wlasciciel As Form = Nothing) As JK_Komunikat_DialogResult_Enum
        Using f As New Form With {.Text = _Tytul, .TopMost = _TopMost, .FormBorderStyle = FormBorderStyle.FixedDialog,
                                  .StartPosition = FormStartPosition.CenterScreen, .MinimizeBox = False, .MaximizeBox = False}
            If _Tlo_ = _Tlo.Blad Then f.BackColor = Color.MistyRose
            Dim ikona As New PictureBox With {.Image = If(_Ikona_ = _Ikona.Pytanie, SystemIcons.Question, SystemIcons.Error).ToBitmap(),
                                              .Location = New Point(12, 12), .Size = New Size(32, 32)}
            Dim tekst As New Label With {.Text = _Tekst.Replace("|", vbNewLine), .AutoSize = True, .MaximumSize = New Size(500, 0), .Location = New Point(56, 12)}
            Dim przyciski As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .AutoSize = True}
            f.Controls.AddRange({ikona, tekst, przyciski})
            Dim teksty() As String = {_Przycisk1, _Przycisk2, _Przycisk3}
            Dim ikony() As _Button_Ikona = {_Ikona1, _Ikona2, _Ikona3}
            Dim wyniki() As DialogResult = {DialogResult.OK, DialogResult.No, DialogResult.Cancel}
            For i = 0 To 2
                If teksty(i) = "" AndAlso ikony(i) = _Button_Ikona.Brak Then Continue For
                Dim b As New Button With {.Text = If(teksty(i) = "", ikony(i).ToString(), teksty(i)), .DialogResult = wyniki(i), .AutoSize = True}
                przyciski.Controls.Add(b)
                If wyniki(i) = _Domyslny Then f.AcceptButton = b
            Next
            f.ClientSize = New Size(If(_Szerokosc > 0, _Szerokosc, Math.Max(tekst.Right, 300) + 12),
                                    If(_Wysokosc > 0, _Wysokosc, Math.Max(tekst.Bottom, ikona.Bottom) + 12 + przyciski.Height))
            Select Case f.ShowDialog(_Wlasciciel)
                Case DialogResult.OK : Return JK_Komunikat_DialogResult_Enum.Tak
                Case DialogResult.No : Return JK_Komunikat_DialogResult_Enum.Nie
            End Select
            Return JK_Komunikat_DialogResult_Enum.Anuluj
        End Using
    End Function
End Module
