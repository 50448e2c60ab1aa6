''' <summary>
''' A small window that tells in Label what a long job is doing.
''' </summary>
Public Class JK_Progress
    Inherits Form

    Public Label As New System.Windows.Forms.Label With {.Dock = DockStyle.Fill, .TextAlign = ContentAlignment.MiddleCenter}

    Public Sub New()
        FormBorderStyle = FormBorderStyle.FixedToolWindow
        ' Manual keeps the Location that JK_Progres_Pokaz_Center_Form sets.
        StartPosition = FormStartPosition.Manual
        ShowInTaskbar = False
        TopMost = True
        Size = New Size(300, 80)
        Controls.Add(Label)
    End Sub
End Class

Public Module module_jk_progres
    Public Sub JK_Progres_Pokaz_Center_Form(_Form As Form, _Progres As JK_Progress)
        ' Centres over the form with integer division: Left 100 and Width 800 give 100 + (800 -
        ' 300) \ 2 = 350.
        _Progres.Location = New Point(_Form.Left + (_Form.Width - _Progres.Width) \ 2, _Form.Top + (_Form.Height - _Progres.Height) \ 2)
        _Progres.Show()
        ' Refresh paints the label now instead of waiting for the message loop.
        _Progres.Refresh()
    End Sub

    ''' <summary>
    ''' Hidden, not disposed, so the same window can be shown again.
    ''' </summary>
    Public Sub JK_Progres_Ukryj(_Progres As JK_Progress)
        _Progres.Hide()
    End Sub
End Module
