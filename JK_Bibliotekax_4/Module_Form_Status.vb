Public Module Module_Form_Status
    ''' <summary>
    ''' The status window that a long job writes to, made when first needed, and its lines.
    ''' </summary>
    Public Form_Status As Form_Pusta
    Public Form_Status_Opisy As RichTextBox

    ''' <summary>
    ''' Shows the status window when hidden and adds the line. A leading "#" and letter give the line its
    ''' colour and are not shown: C error, N document, S step, P product. The further arguments are taken
    ''' and not used.
    ''' </summary>
    Public Sub Form_Status_Dodaj_Opis(_Opis As String, ParamArray _Opcje() As Object)
        If Form_Status Is Nothing OrElse Form_Status.IsDisposed Then
            Form_Status = New Form_Pusta With {.Text = "Status", .Size = New Size(640, 420)}
            Form_Status_Opisy = New RichTextBox With {.Dock = DockStyle.Fill, .ReadOnly = True}
            Form_Status.Controls.Add(Form_Status_Opisy)
        End If
        If Not Form_Status.Visible Then Form_Status.Show()
        Dim kolor = Color.Black
        If _Opis.Length > 1 AndAlso _Opis(0) = "#" AndAlso Char.IsLetter(_Opis(1)) Then
            Select Case _Opis(1)
                Case "C" : kolor = Color.Red
                Case "N" : kolor = Color.Navy
                Case "S" : kolor = Color.Gray
                Case "P" : kolor = Color.DarkOrange
            End Select
            _Opis = _Opis.Substring(2)
        End If
        Form_Status_Opisy.SelectionStart = Form_Status_Opisy.TextLength
        Form_Status_Opisy.SelectionColor = kolor
        Form_Status_Opisy.AppendText(_Opis & vbNewLine)
        Form_Status_Opisy.ScrollToCaret()
    End Sub

    ''' <summary>
    ''' Writes the line to System.Diagnostics.Trace; the further arguments are taken and not used.
    ''' </summary>
    Public Sub Form_Status_Dodaj_Opis_Debug(_Opis As String, ParamArray _Opcje() As Object)
        Trace.WriteLine(_Opis)
    End Sub
End Module
